' Expands a special code into a sequence of characters when no cluster is open, and otherwise
' leaves the position for the caller. Only three codes from SpecialScriptSet produce output here;
' the rest advance the index without writing anything.
Option Strict On
Option Explicit On
Public Class SpecialScript
    Inherits KhmerScript
    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        ' State -1 means no cluster is open; any other state returns index unchanged and consumes
        ' nothing. For example, KHA_NYO_AM at index 5 appends five characters and returns 6.
        If currentState = -1 Then
            Select Case Me.khmerUnicode
                Case SpecialScriptSet.KHA_NYO_AM
                    output = output + ChrW(ConsonantSet.KHA)
                    output = output + ChrW(VariousSignSet.COEUNG)
                    output = output + ChrW(ConsonantSet.NYO)
                    output = output + ChrW(DependentVowelSignSet.SRAK_U)
                    output = output + ChrW(VariousSignSet.NIKAHIT)
                Case SpecialScriptSet.GIVE
                    output = output + ChrW(IndependentVowelSet.QOO1)
                    output = output + ChrW(VariousSignSet.COEUNG)
                    output = output + ChrW(ConsonantSet.YO)
                Case SpecialScriptSet.ILLEGAL_LYY
                    output = output + ChrW(IndependentVowelSet.RYY)
            End Select
            Return index + 1
        Else
            Return index
        End If

    End Function
End Class
