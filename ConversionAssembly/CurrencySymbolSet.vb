''' <summary>
''' Summary of CurrencySymbolSet.
''' </summary>
Public Class CurrencySymbolSet
	''' <summary>
	''' Code points in these sets are decimal: 6107 is U+17DB.
	''' </summary>
	Public Shared RIEL As Integer = 6107
End Class
