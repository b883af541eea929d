' Abstract base for sub-script items. WestSubScript overrides render; this base render writes
' nothing and leaves the buffers and state untouched.
Option Strict On
Option Explicit On
Public MustInherit Class SubScript
    Inherits KhmerScript
    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long

    End Function
End Class
