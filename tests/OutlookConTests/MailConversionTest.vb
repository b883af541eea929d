Imports System.IO
Imports Outlook_Con
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' Converts a mail body as the Outlook converter does: Word opens the exported HTML, convert runs
''' the Word converter's passes over it, and Word saves it back as HTML.
''' </summary>
Public Class MailConversionTest
    <Fact>
    Public Sub TheSavedMailHoldsUnicodeTextInTheUnicodeFonts()
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".htm")
        IO.File.WriteAllText(file, "<html><body><p><span style=""font-family:'Limon S1'; font-size:20pt"">éf¶ExqñaMkMeNIt</span> " &
                                   "<span style=""font-family:'ABC-TEXT-05'; font-size:20pt"">á</span> " &
                                   "<a href=""http://example.org/""><span style=""font-family:'Khek Mool'; font-size:20pt"">kS</span></a></p>" &
                                   "<div class=""wordart"" style=""font-family:'Limon R1'; font-size:30pt"">´</div></body></html>")
        Dim app As New Word.ApplicationClass()
        Dim doc As Word.Document = app.Documents.Open(FileName:=file)
        conversion.convert(doc)
        app.ActiveDocument.SaveAs(FileName:=file, FileFormat:=Word.WdSaveFormat.wdFormatHTML)

        Dim saved As Word.Document = New Word.Application().Documents.Open(file)
        Assert.Equal({"ថ្ងៃខែឆ្នាំកំណើត", "Khmer Kep", "10"}, {saved.Range(0, 16).Text, saved.Range(0, 16).Font.Name, CStr(saved.Range(0, 16).Font.Size)})
        Assert.Equal({"បា", "Khmer Kep", "12"}, {saved.Range(17, 19).Text, saved.Range(17, 19).Font.Name, CStr(saved.Range(17, 19).Font.Size)})
        Dim link As Word.Range = saved.Hyperlinks(1).Range
        Assert.Equal({" កាំ ", "Khmer Kep", "Khmer Mool"}, {link.Text, saved.Range(link.Start, link.Start + 1).Font.Name, saved.Range(link.Start + 1, link.End - 1).Font.Name})
        Assert.Equal({"ខ្ញុំ", "Khmer Mool", "15"}, {saved.Shapes(1).TextEffect.Text, saved.Shapes(1).TextEffect.FontName, CStr(saved.Shapes(1).TextEffect.FontSize)})
    End Sub
End Class
