Imports System.IO
Imports ConversionAssembly

Public Class EngineTest
    <Fact>
    Public Sub GetUnicodePassesControlCodesMapsKnownCodesAndStarsTheRest()
        Dim path As String = System.IO.Path.GetTempFileName()
        ' The map holds a comment line, a blank line and one entry: input code 006B, output 1780
        ' and type 1. The assertions below show hex codes and type 1 read as CONSONANT.
        File.WriteAllText(path, "# test map" & vbLf & "   " & vbLf & "006B 1780 1" & vbLf)
        Dim eng As Engine = Nothing
        ' The Engine is built inside RunForm, so any message box it raises is closed and recorded.
        RunForm(New Windows.Forms.Form(), Sub() eng = New Engine(path))
        ' The map file is deleted before any lookup, so these results depend only on what the
        ' constructor read.
        File.Delete(path)

        Dim tab As UnicodeWithType = eng.getUnicode(ControlChars.Tab)
        Assert.Equal(9, tab.code)
        Assert.Equal(KhmerScriptSet.INDEPENDENT_SCRIPT, tab.type)

        Dim ka As UnicodeWithType = eng.getUnicode("k"c)
        Assert.Equal(&H1780, ka.code)
        Assert.Equal(KhmerScriptSet.CONSONANT, ka.type)

        ' A code that is not in the map and not a control code comes back as '*' of type
        ' INDEPENDENT_SCRIPT.
        Dim unknown As UnicodeWithType = eng.getUnicode("z"c)
        Assert.Equal(AscW("*"c), unknown.code)
        Assert.Equal(KhmerScriptSet.INDEPENDENT_SCRIPT, unknown.type)
    End Sub
End Class
