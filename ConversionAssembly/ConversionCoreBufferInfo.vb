''' <summary>
''' Summary of ConversionCoreBufferInfo.
''' </summary>
Public Class ConversionCoreBufferInfo
	
	Public Sub New()
	End Sub
	
	''' <summary>
	''' Slot indexes into the core buffer, with SIZE as its length, so valid slots are 0 to 3.
	''' </summary>
	Public Shared SIZE As Byte = 4
	Public Shared CONSONANT As Byte = 0
	Public Shared SUB_SCRIPT1 As Byte = 1
	Public Shared SUB_SCRIPT2 As Byte = 2
	Public Shared CONSONANT_SHIFTER As Byte = 3
	
	
End Class
