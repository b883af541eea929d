''' <summary>
''' Summary of DiacriticSignSet.
''' </summary>
Public Class DiacriticSignSet
	''' <summary>
	''' 6109 is U+17DD, written in decimal like the other sets.
	''' </summary>
	Public Shared ATTHACAN As Integer = 6109
End Class
