''' <summary>
''' Holds one shared Integer code named AVAKRAHASANYA.
''' </summary>
Public Class SignSet

    Public Shared AVAKRAHASANYA As Integer = 6108

End Class
