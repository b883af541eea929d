''' <summary>
''' Offer a model for a format string.
''' </summary>
Public Class  FormatString
	''' <summary>
	''' The parameterless constructor sets both fields to empty strings; the other constructor
	''' stores whatever it is given, including Nothing.
	''' </summary>
	private sentenceValue, fontNameValue As String
	
	Public Sub New(sentence_ As String, fontName_ As String)
		sentenceValue = sentence_
		fontNameValue = fontName_
	End Sub
	
	Public Sub New()	
		sentenceValue = ""
		fontNameValue=""
	End Sub
	
	''' <summary>
	''' Copies the whole sentence into a new array on each call. The index is zero-based and must
	''' fall inside the sentence, or the array access throws.
	''' </summary>
	Public Function getCharacter (index As Integer) As Char
		Dim chrs As Char() = sentenceValue.ToCharArray
		Return chrs ( index )
	End Function
	
	Property sentence () As String
		Get
			Return sentenceValue
		End Get
		Set (value As String)
			sentenceValue = value
		End Set
	End Property
	
	Property fontName () As String
		Get
			Return fontNameValue
		End Get
		Set (value As String)
			fontNameValue = value
		End Set
	End Property
End Class
