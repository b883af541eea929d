''' <summary>
''' Summary of IndependentScript.
''' </summary>
Public Class  IndependentScript
	Inherits KhmerScript
	
	Public Sub New (code as Integer)
		MyBase.New(code)
	End Sub
	
	''' <summary>
	''' Renders only when no cluster is open, by appending itself to output. Otherwise it returns
	''' index unchanged, so the caller flushes the cluster and calls again with state -1.
	''' </summary>
	Public Overrides Function render (ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer,index As Long, terminatorGraph(,) As Boolean) As Long
		Dim nextIndex As Long = 0
	    
		If currentState = -1 Then
			output &= ChrW (khmerUnicode)
			nextIndex = index + 1
		Else
		    nextIndex = index
		End If 
		
		Return nextIndex
	End Function
	
End Class
