Partial Public Class Form1

    ''' <summary>
    ''' Converts one floating shape for ShapeSearch. A WordArt shape's text effect goes the way
    ''' ILshapeSearch takes an inline one; any other shape's text goes through the same font passes
    ''' as the body.
    ''' </summary>
    Public Sub ShapeConvert(ByVal wshape As Object)
        On Error Resume Next
        If wshape.Type = Microsoft.Office.Core.MsoShapeType.msoTextEffect Then
            If fontsearch(wshape.TextEffect, False) = True Then
                wshape.TextEffect.Text = strconvert(wshape.TextEffect.Text, wshape.TextEffect.FontName)
                wshape.TextEffect.FontName = Unicodefont
                wshape.TextEffect.FontSize = wshape.TextEffect.FontSize * UnicodeSize
            End If
        ElseIf wshape.TextFrame.HasText Then
            ConvertDoc(wshape.TextFrame.TextRange)
        End If
    End Sub

End Class
