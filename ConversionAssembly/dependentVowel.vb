''' <summary>
''' Summary of DependentVowel.
''' </summary>
Public MustInherit Class DependentVowel
	Inherits  KhmerScript
	
	Public Sub New(code As Integer)
		MyBase.New(code)
	End Sub
	
	''' <summary>
	''' This base version has no body and so returns 0, which makes reformKhmerSentence stop its
	''' walk.
	''' </summary>
	Public Overrides Function render (ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, index As Long, terminatorGraph(,) As Boolean) As Long
		'By Default
	End Function
End Class
