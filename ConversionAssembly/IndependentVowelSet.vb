''' <summary>
''' Summary of IndependentVowelSet.
''' </summary>
Public Class IndependentVowelSet
	''' <summary>
	''' Decimal code points, running consecutively from 6051 (U+17A3) to 6067 (U+17B3).
	''' </summary>
	Public Shared QAQ As Integer = 6051
	Public Shared QAA As Integer = 6052
	Public Shared QI As Integer = 6053
	Public Shared QII As Integer = 6054
	Public Shared QU As Integer = 6055
	Public Shared QUK As Integer = 6056
	Public Shared QUU As Integer = 6057
	Public Shared QUUV As Integer = 6058
	Public Shared RY As Integer = 6059
	Public Shared RYY As Integer = 6060
	Public Shared LY As Integer = 6061
	Public Shared LYY As Integer = 6062
	Public Shared QE As Integer = 6063
	Public Shared QAI As Integer = 6064
	Public Shared QOO1 As Integer = 6065
	Public Shared QOO2 As Integer = 6066
	Public Shared QAU As Integer = 6067
End Class
