''' <summary>
''' Summary of ConversionVowelBufferInfo.
''' </summary>
Public Class ConversionVowelBufferInfo

    Public Sub New()
    End Sub

    ''' <summary>
    ''' SIZE is the vowel buffer's length, and the other five fields are its slot indexes, 0 to 4.
    ''' </summary>
    Public Shared SIZE As Byte = 5
    Public Shared WEST_VOWEL As Byte = 0
    Public Shared EAST_VOWEL As Byte = 1
    Public Shared SOUTH_VOWEL As Byte = 2
    Public Shared NORTH_VOWEL As Byte = 3
    Public Shared VARIOUS_SIGN As Byte = 4
End Class
