''' <summary>
''' Consonant shifter script, which render either writes straight to output or records in the
''' cluster's shifter slot.
''' </summary>
Public Class ConsonantShifter
    Inherits KhmerScript


    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        ' With no cluster in progress (state -1) the shifter is emitted on its own. Otherwise it
        ' is left unconsumed if the graph forbids CS after the current state or the slot is
        ' already taken. Unlike Consonant, it never changes currentState.
        If currentState = -1 Then
            output += ChrW(Me.khmerUnicode)
            Return index + 1
        End If
        If Me.isTerminator(terminatorGraph, currentState) Then
            Return index
        End If
        If coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER) Is Nothing Then
            coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER) = Me
            Return index + 1
        Else
            Return index
        End If
    End Function

    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
        If terminatorGraph(currentState, TerminatorGraphInfo.CS) Then
            Return False
        End If
        Return True
    End Function
End Class
