''' <summary>
''' Pairs an integer code with a byte type tag in two public, mutable fields.
''' </summary>
Public Class UnicodeWithType
    Public code As Integer
    Public type As Byte
    Public Sub New(ByVal code As Integer, ByVal type As Byte)
        Me.code = code
        Me.type = type
    End Sub

End Class
