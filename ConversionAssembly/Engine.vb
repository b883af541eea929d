' Loads a font-code-to-Unicode table from a text file and answers lookups from it. The constructor
' reads each non-blank line not starting with # as fixed-position hex fields and stores them in a
' FontDictionary keyed by font code. The first malformed line, or a duplicate key, raises an
' exception that is shown in a message box and ends the load, keeping the entries already added.
Imports System.IO

''' <summary>
''' Represent a conversion engine.
''' </summary>
Public Class Engine
	Protected dictionary As FontDictionary
	Private Const asteriskCode As Integer = &H2a
	Private Const independentType As Byte = &H03
	
	Public Sub New(ByVal fileName As String)
		Dim line As String = ""
		dictionary = new FontDictionary
		Dim fontCode As Integer = 0
		Dim unicodeCode As Integer = 0
		Dim unicodeType As Byte = 0
		Dim unicodeWType As UnicodeWithType
		Dim thisStream As StreamReader
		Try
			thisStream = File.OpenText(fileName)
			Do
				line = thisStream.readLine()
				If Trim(line) <> "" AndAlso Trim(line).Substring(0,1)<> "#"  Then
					line = Trim (line)
					' Fixed layout: four hex digits at offset 0, four at 5, and one at 10. For
					' example, a line AAAA BBBB C gives font code AAAA, unicode BBBB and type C.
					fontCode = CType ("&H" & line.Substring(0, 4), Integer)
					unicodeCode = CType ("&H" & line.Substring(5, 4), Integer)
					unicodeType = CType ("&H" & line.Substring(10, 1), Byte)
					unicodeWType = New UnicodeWithType( unicodeCode, unicodeType)
					dictionary.Add(fontCode, unicodeWType)
				End If
			Loop Until line Is Nothing
			Catch AE As ArgumentException
				MsgBox ( AE.ToString())
			Catch e As Exception
				MsgBox ("Error")
				MsgBox (e.ToString())
			End Try
			If thisStream IsNot Nothing Then thisStream.Close()
	End Sub
	
	Public Function getUnicode (index As Integer) As UnicodeWithType
		' Codes below hex 20 bypass the table, which FontDictionary would refuse as keys anyway.
		' Unmapped codes become an asterisk, and both cases are typed as independent.
		If index >= &H20 Then
			If dictionary.Contains ( index ) Then 
				Return dictionary (index)
			Else
				Return New UnicodeWithType ( asteriskCode , independentType )
			End If
		Else
				Return New UnicodeWithType ( index, independentType )
		End If
	End Function

	Public Function getUnicode (c As Char) As UnicodeWithType
		Return getUnicode (AscW(c))
	End Function
End Class
