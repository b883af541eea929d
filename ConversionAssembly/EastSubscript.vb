''' <summary>
''' Represent  a sub-consonant that place a the east side of the consonant.
''' </summary>
Public Class EastSubscript
	Inherits SubScript
	
	Public Sub New(code As Integer)
		MyBase.New(code)
	End Sub
	
	''' <summary>
	''' At state -1 no cluster is open, so the subscript goes straight to output behind COEUNG.
	''' Otherwise it fills SUB_SCRIPT1, then SUB_SCRIPT2, and sets the state to ESS. When both slots
	''' are full or the graph forbids it, index is returned unchanged.
	''' </summary>
	Public Overrides Function render (ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, index As Long, terminatorGraph(,) As Boolean) As Long
		Dim nextIndex As Long = 0
		    
		If currentState = -1   Then
		    output &= ChrW (VariousSignSet.COEUNG) & ChrW (khmerUnicode)
		    nextIndex = index + 1
		ElseIf isTerminator (terminatorGraph,currentState) Then
		    nextIndex = index
		Else
		    If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) Is Nothing Then
			coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) = Me
			currentState = TerminatorGraphInfo.ESS
			nextIndex = index + 1
		    ElseIf coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) Is Nothing Then
			coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) = Me
			currentState = TerminatorGraphInfo.ESS
			nextIndex = index + 1
		    Else 
			nextIndex = index
		    End If
		End If
			    
			    
		Return nextIndex
	End Function
	
	''' <summary>
	''' A False cell at row currentState, column ESS means a subscript cannot follow that state, so
	''' the caller must close the cluster.
	''' </summary>
	Private Function isTerminator (terminatorGraph(,) As Boolean, currentState As Integer ) As Boolean
	  
	    If terminatorGraph(currentState , TerminatorGraphInfo.ESS) Then 
		Return False
	    End If
	    Return True
	End Function
	
End Class
