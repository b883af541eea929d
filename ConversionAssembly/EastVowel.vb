''' <summary>
''' Represent a vowel that is placed at the east side of its related consonant.
''' </summary>
Public Class EastVowel
	Inherits DependentVowel
	
	Public Sub New(code As Integer)
		MyBase.New(code)
	End Sub
	
  ''' <summary>
  ''' Works like EastSubscript but has a single EAST_VOWEL slot. A second east vowel, or a state
  ''' whose graph cell for EV is False, returns index unchanged so the caller closes the cluster
  ''' first.
  ''' </summary>
  Public Overrides Function render (ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer,index As Long, terminatorGraph(,) As Boolean) As Long
	
	Dim nextIndex As Long = 0
	    
	If currentState = -1 Then
	     output &= ChrW (khmerUnicode)
	     nextIndex = index + 1
	ElseIf isTerminator (terminatorGraph , currentState) Then
	    nextIndex = index
	Else
	    If vowelBuffer (ConversionVowelBufferInfo.EAST_VOWEL) Is Nothing Then
		vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) = Me
		nextIndex = index + 1
		currentState = TerminatorGraphInfo.EV
	    Else
		nextIndex = index
	    End If
	End If 
		
		Return nextIndex

	End Function
  
	
	''' <summary>
	''' Reads row currentState, column EV of the graph; False there ends the cluster.
	''' </summary>
	Private Function isTerminator (terminatorGraph(,) As Boolean, currentState As Integer ) As Boolean
	  
	    If terminatorGraph(currentState , TerminatorGraphInfo.EV) Then 
		Return False
	    End If
	    Return True
	End Function
End Class
