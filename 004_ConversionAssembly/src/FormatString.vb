''' <summary>
''' Offer a model for a format string.
''' </summary>
Public Class  FormatString
	private stence, fN As String
	
	Public Sub New(sentence_ As String, fontName_ As String)
		stence = sentence_
		fN = fontName_
	End Sub
	
	Public Sub New()	
		stence = ""
		fN=""
	End Sub
	
	''' <summary>
	''' Each call copies the whole sentence. The index must lie between 0 and Length - 1, or the
	''' array access throws.
	''' </summary>
	Public Function getCharacter (index As Integer) As Char
		Dim chrs As Char() = stence.ToCharArray
		Return chrs ( index )
	End Function
	
	Property sentence () As String
		Get
			Return stence
		End Get
		Set (value As String)
			stence = value
		End Set
	End Property
	
	Property fontName () As String
		Get
			Return fN
		End Get
		Set (value As String)
			fN = value
		End Set
	End Property
End Class
