' Places a west sub-script in the core buffer's SUB_SCRIPT2 slot and moves currentState to WSS. It
' refuses the item when the terminator graph lacks a WSS edge or the slot is already filled.
Option Strict On
Option Explicit On
Public Class WestSubScript
    Inherits SubScript
    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        ' With state -1 both checks are skipped and the slot is overwritten. Otherwise, returning
        ' index unchanged leaves the item unconsumed.
        If currentState <> -1 Then
            If Me.isTerminator(terminatorGraph, currentState) Then Return index
            If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) IsNot Nothing Then Return index
        End If
        coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) = Me
        currentState = TerminatorGraphInfo.WSS
        Return index + 1 ' Increase position
    End Function
    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
        If terminatorGraph(currentState, TerminatorGraphInfo.WSS) Then
            Return False
        Else
            Return True
        End If
    End Function
End Class
