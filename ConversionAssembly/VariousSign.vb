' Writes a various sign straight to output when no cluster is open. Otherwise it parks the sign in
' the vowel buffer's VARIOUS_SIGN slot, if the terminator graph allows it.
Option Strict On
Option Explicit On
Public Class VariousSign
    Inherits KhmerScript
    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
    If currentState = -1 Then
      output = output + ChrW(Me.khmerUnicode)
      Return index + 1
    Else
      ' Unlike the vowel and sub-script classes, this path leaves currentState unchanged, so the
      ' next item is checked against the state from before the sign.
      If Me.isTerminator(terminatorGraph, currentState) Then Return index
      If vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN) Is Nothing Then
        vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN) = Me
        Return index + 1
      Else
        Return index
      End If
    End If

  End Function
  ''' <summary>
  ''' Returns True when terminatorGraph has no VS edge from currentState, which ends the cluster.
  ''' </summary>
  Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
    If terminatorGraph(currentState, TerminatorGraphInfo.VS) Then
      Return False
    Else
      Return True
    End If

  End Function
End Class
