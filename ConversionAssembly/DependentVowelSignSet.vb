''' <summary>
''' Summary of DependentVowelSignSet.
''' </summary>
Public Class DependentVowelSignSet
	''' <summary>
	''' Consecutive decimal codes from 6070 to 6085. ConversionController compares SRAK_AA and
	''' SRAK_U with a buffered vowel's khmerUnicode. They are Shared fields, not constants, so code
	''' can reassign them at run time.
	''' </summary>
	Public Shared SRAK_AA As Integer = 6070
	Public Shared SRAK_I As Integer = 6071
	Public Shared SRAK_II As Integer = 6072
	Public Shared SRAK_Y As Integer = 6073
	Public Shared SRAK_YY As Integer  = 6074
	Public Shared SRAK_U As Integer = 6075
	Public Shared SRAK_UU As Integer = 6076
	Public Shared SRAK_UA As Integer = 6077
	Public Shared SRAK_OE As Integer = 6078
	Public Shared SRAK_YA As Integer = 6079
	Public Shared SRAK_IE As Integer = 6080
	Public Shared SRAK_E As Integer = 6081
	Public Shared SRAK_AE As Integer = 6082
	Public Shared SRAK_AI As Integer = 6083
	Public Shared SRAK_OO As Integer = 6084
	Public Shared SRAK_AU As Integer = 6085

End Class
