Imports System.IO
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' Converts a stand-in Word document opened from a file, as the program does: the form offers the
''' document that the stand-in Word has open, and Convert saves and converts the copy.
''' </summary>
Public Class WordConversionTest
    Public Sub New()
        QuitRunning("Word")
    End Sub

    Private Const Source As String =
        "<html><body>" &
        "<div class=""header""><p><span style=""font-family:'Limon S1'; font-size:20pt"">éf¶</span></p></div>" &
        "<p><span style=""font-family:'Limon S1'; font-size:20pt"">éf¶ExqñaMkMeNIt</span>" &
        "<span style=""font-family:Arial; font-size:12pt""> </span>" &
        "<span style=""font-family:'ABC-TEXT-05'; font-size:20pt"">á</span>" &
        "<span style=""font-family:Arial; font-size:12pt""> </span>" &
        "<span style=""font-family:'Khek Anlongvill'; font-size:20pt"">kS</span>" &
        "<sup style=""font-family:'Limon S1'; font-size:10pt"">´</sup>" &
        "<span class=""comment""><span style=""font-family:'Limon S1'; font-size:20pt"">´</span></span>" &
        "<span class=""footnote""><span style=""font-family:'ABC-TEXT-05'; font-size:10pt"">á</span></span></p>" &
        "<div class=""shape""><p><span style=""font-family:'Khek Anlongvill'; font-size:20pt"">kS</span></p></div>" &
        "</body></html>"

    Private Shared Sub AssertRun(r As Word.Range, text As String, font As String, size As Single)
        Assert.Equal(text, r.Text)
        Assert.Equal(font, r.Font.Name)
        Assert.Equal(size, r.Font.Size)
    End Sub

    ''' <summary>
    ''' Converts the document through the form, with the stand-in Word holding it open, and opens
    ''' the converted copy.
    ''' </summary>
    Private Shared Function ConvertOpenDocument(html As String) As Word.Document
        Dim copy As String = ConvertOpenFile("OFFICE_STANDIN_WORD", "letter.html", html, Function() New WordAutomation.Form1())
        Return New Word.Application().Documents.Open(copy)
    End Function

    <Fact>
    Public Sub ConvertSavesAConvertedCopyAndLeavesTheSource()
        Dim doc As Word.Document = ConvertOpenDocument(Source)
        AssertRun(doc.Range(0, 16), "ថ្ងៃខែឆ្នាំកំណើត", "Khmer Kep", 10)
        AssertRun(doc.Range(17, 19), "បា", "Khmer Kep", 12)
        AssertRun(doc.Range(20, 23), "កាំ", "Khmer Kep", 20)
        AssertRun(doc.Range(23, 28), "ខ្ញុំ", "Khmer Kep", 5)
        Assert.Equal(-1, doc.Range(23, 28).Font.Superscript)
        AssertRun(doc.Comments(1).Range, "ខ្ញុំ", "Khmer Kep", 10)
        AssertRun(doc.Footnotes(1).Range, "បា", "Khmer Kep", 6)
        AssertRun(doc.Sections(1).Headers(1).Range.Characters(1), "ថ", "Khmer Kep", 10)
        Assert.Equal("ថ្ងៃ" & vbCr, doc.Sections(1).Headers(1).Range.Text)
        Assert.Equal("កាំ" & vbCr, doc.Shapes(1).TextFrame.TextRange.Text)
    End Sub

    <Fact>
    Public Sub LinksGetKhmerKepSpacesAndWordArtTakesTheUnicodeFont()
        Dim doc As Word.Document = ConvertOpenDocument(
            "<html><body><p><a href=""http://example.org/""><span style=""font-family:'Limon S1'; font-size:20pt"">´</span></a>" &
            "<span class=""wordart"" style=""font-family:'ABC-TEXT-05'; font-size:30pt"">á</span></p>" &
            "<p style=""font-family:'Limon S1'; font-size:20pt""><span style=""font-family:'Limon S1'; font-size:20pt"">´</span></p>" &
            "<div class=""wordart"" style=""font-family:'Khek Anlongvill'; font-size:30pt"">kS</div></body></html>")

        Dim link As Word.Range = doc.Hyperlinks(1).Range
        Assert.Equal(" ខ្ញុំ ", link.Text)
        Assert.Equal("Khmer Kep", link.Font.Name)
        Dim wordArt As Word.InlineShape = doc.InlineShapes(1)
        Assert.Equal(link.End, wordArt.Range.Start)
        Assert.Equal({"បា", "Khmer Kep", "18"}, {wordArt.TextEffect.Text, wordArt.TextEffect.FontName, CStr(wordArt.TextEffect.FontSize)})
        AssertRun(doc.Range(wordArt.Range.End + 1, doc.Content.End), "ខ្ញុំ" & vbCr, "Khmer Kep", 10)
        Dim shape As Word.TextEffect = doc.Shapes(1).TextEffect
        Assert.Equal({"កាំ", "Khmer Kep", "30"}, {shape.Text, shape.FontName, CStr(shape.FontSize)})
    End Sub

    ''' <summary>
    ''' A header paragraph whose mark is in the legacy font: the mark is formatted in the header,
    ''' not at the same offset of the body.
    ''' </summary>
    <Fact>
    Public Sub AParagraphMarkIsFormattedInItsOwnStory()
        Dim doc As Word.Document = ConvertOpenDocument(
            "<html><body><div class=""header""><p style=""font-family:'Limon S1'; font-size:20pt""><span style=""font-family:'Limon S1'; font-size:20pt"">éf¶</span></p></div>" &
            "<p style=""font-family:Arial; font-size:12pt""><span style=""font-family:Arial; font-size:12pt"">abc</span></p></body></html>")
        AssertRun(doc.Range(0, 4), "abc" & vbCr, "Arial", 12)
        AssertRun(doc.Sections(1).Headers(1).Range, "ថ្ងៃ" & vbCr, "Khmer Kep", 10)
    End Sub

    ''' <summary>
    ''' Word, which held the document at load, is closed before Convert: the browsed document is
    ''' opened and converted into the proposed copy.
    ''' </summary>
    <Fact>
    Public Sub ConvertOpensTheSourceWhenWordWasClosedAfterLoad()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Dim src As String = Path.Combine(dir, "letter.html")
        File.WriteAllText(src, "<html><body><p><span style=""font-family:'Limon S1'; font-size:20pt"">´</span></p></body></html>")
        Environment.SetEnvironmentVariable("OFFICE_STANDIN_WORD", src)
        Dim form As New WordAutomation.Form1()
        RunForm(form, Sub()
                          Environment.SetEnvironmentVariable("OFFICE_STANDIN_WORD", Nothing)
                          Click(form, "btnConvert")
                      End Sub)
        AssertRun(New Word.Application().Documents.Open(Path.Combine(dir, "letter(Unicode).html")).Range(0, 5), "ខ្ញុំ", "Khmer Kep", 10)
    End Sub

    ''' <summary>
    ''' A copy that can't be saved, and no overwrite: the form is ready for another try.
    ''' </summary>
    <Fact>
    Public Sub DecliningTheOverwriteAfterAFailedSaveResetsTheForm()
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".html")
        IO.File.WriteAllText(file, Source)
        Dim form As New WordAutomation.Form1()
        ConvertInto("OFFICE_STANDIN_WORD", file, True, Path.Combine(file & ".missing", "letter(Unicode).html"), form)
        Assert.Equal({"Convert to Unicode", "True"}, {form.btnConvert.Text, CStr(form.btnBrowse.Enabled)})
    End Sub
End Class
