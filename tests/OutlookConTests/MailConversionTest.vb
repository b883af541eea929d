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
        ' The conversion reads its data/ folder relative to the current directory, so the test
        ' output folder is made current before anything converts; the third test leaves that
        ' folder out to make the run fail.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        ' A random name under the temp folder keeps runs apart, and the .htm extension makes Word
        ' open the file as HTML, as the converter's export does.
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".htm")
        ' One body covers each place a legacy run can sit: plain spans in three families, a run
        ' inside a hyperlink, an inline wordart span and a floating wordart div.
        IO.File.WriteAllText(file, "<html><body><p><span style=""font-family:'Limon S1'; font-size:20pt"">éf¶ExqñaMkMeNIt</span> " &
                                   "<span style=""font-family:'ABC-TEXT-05'; font-size:20pt"">á</span> " &
                                   "<a href=""http://example.org/""><span style=""font-family:'Khek Mool'; font-size:20pt"">kS</span></a>" &
                                   "<span class=""wordart"" style=""font-family:'ABC-TEXT-05'; font-size:20pt"">á</span></p>" &
                                   "<div class=""wordart"" style=""font-family:'Limon R1'; font-size:30pt"">´</div></body></html>")
        Dim app As New Word.ApplicationClass()
        Dim doc As Word.Document = app.Documents.Open(FileName:=file)
        conversion.convert(doc)
        ' The document is saved through ActiveDocument, so the document just opened must be the
        ' active one. It is saved as HTML over the same file, as the mail body is written back.
        app.ActiveDocument.SaveAs(FileName:=file, FileFormat:=Word.WdSaveFormat.wdFormatHTML)

        ' A second Application reopens the file, so the asserts read what Word wrote to disk and
        ' not the converted document still in memory.
        Dim saved As Word.Document = New Word.Application().Documents.Open(file)
        ' The first 16 characters are the Limon S1 run: 20pt comes out as Khmer Kep 10pt, half its
        ' size.
        Assert.Equal({"ថ្ងៃខែឆ្នាំកំណើត", "Khmer Kep", "10"}, {saved.Range(0, 16).Text, saved.Range(0, 16).Font.Name, CStr(saved.Range(0, 16).Font.Size)})
        ' Offset 17 skips the space at 16. The ABC-TEXT-05 run goes from 20pt to 12pt, which is
        ' 0.6 of its size.
        Assert.Equal({"បា", "Khmer Kep", "12"}, {saved.Range(17, 19).Text, saved.Range(17, 19).Font.Name, CStr(saved.Range(17, 19).Font.Size)})
        Dim link As Word.Range = saved.Hyperlinks(1).Range
        ' The link text gains a space on each side. The leading space is in Khmer Kep, while Start
        ' + 1 to End - 1 leaves both spaces out and reads the Khek Mool text as Khmer Mool.
        Assert.Equal({" កាំ ", "Khmer Kep", "Khmer Mool"}, {link.Text, saved.Range(link.Start, link.Start + 1).Font.Name, saved.Range(link.Start + 1, link.End - 1).Font.Name})
        ' The floating wordart in Limon R1 at 30pt becomes Khmer Mool at 15pt, half its size.
        Assert.Equal({"ខ្ញុំ", "Khmer Mool", "15"}, {saved.Shapes(1).TextEffect.Text, saved.Shapes(1).TextEffect.FontName, CStr(saved.Shapes(1).TextEffect.FontSize)})
        ' Inline wordart follows the same rule as the ABC-TEXT-05 text run: 20pt becomes 12pt in
        ' Khmer Kep.
        Assert.Equal({"បា", "Khmer Kep", "12"}, {saved.InlineShapes(1).TextEffect.Text, saved.InlineShapes(1).TextEffect.FontName, CStr(saved.InlineShapes(1).TextEffect.FontSize)})
    End Sub
    ''' <summary>
    ''' Each font's search may start where an earlier font's last match left the range: the Khek run
    ''' and the superscript stand before runs of fonts searched earlier. A superscript converted as
    ''' such ends at 12pt; the plain pass would make it 18pt.
    ''' </summary>
    <Fact>
    Public Sub EveryLegacyRunIsConvertedWhateverTheOrderOfItsFonts()
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".htm")
        ' The Khek run comes first and the ABC-TEXT-05A superscript stands before the Limon R1 and
        ' Limon S1 runs, so a search that resumed after an earlier font's last match would skip
        ' them.
        IO.File.WriteAllText(file, "<html><body><p><span style=""font-family:'Khek Anlongvill'; font-size:16pt"">kS</span></p>" &
                                   "<p><sup style=""font-family:'ABC-TEXT-05A'; font-size:30pt"">´</sup><span style=""font-family:'Limon R1'; font-size:16pt"">Exµr</span> " &
                                   "<span style=""font-family:'Limon S1'; font-size:20pt"">éf¶</span></p></body></html>")
        Dim doc As Word.Document = New Word.ApplicationClass().Documents.Open(FileName:=file)
        conversion.convert(doc)

        ' runs records the text with a "[font size]" mark at each place the font or size changes.
        ' key holds the current mark.
        Dim runs As String = "", key As String = ""
        ' Each single character of the main story is visited, paragraph marks included, so each
        ' run boundary shows up in the trace.
        For i As Integer = 0 To doc.Range.End - 1
            Dim c As Word.Range = doc.Range(i, i + 1)
            ' The If on one line applies to both statements after Then, so the mark is stored and
            ' appended only when it differs from the previous character's.
            If key <> c.Font.Name & " " & c.Font.Size Then key = c.Font.Name & " " & c.Font.Size : runs &= "[" & key & "]"
            runs &= c.Text
        Next
        ' Expected results: Khek at 16pt keeps its size in Khmer Kep; the superscript goes from
        ' 30pt to 12pt; Limon R1 goes from 16pt to Khmer Mool 8pt; Limon S1 goes from 20pt to
        ' 10pt. The space and the paragraph marks stay in the default Times New Roman 12.
        Assert.Equal("[Khmer Kep 16]កាំ[Times New Roman 12]" & vbCr &
                     "[Khmer Kep 12]់[Khmer Mool 8]ខ្មែរ[Times New Roman 12] [Khmer Kep 10]ថ្ងៃ[Times New Roman 12]" & vbCr, runs)
    End Sub
    ''' <summary>
    ''' Without the install folder, whose data/ the library reads, the run stops with a message and
    ''' the mail keeps its body.
    ''' </summary>
    <Fact>
    Public Sub AFailedConversionLeavesTheMailAsItWas()
        ' This fresh folder has no data/ folder. Once it is made current, the library's data
        ' lookup fails.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(dir, "mails"))
        Dim body As String = "<html><body><p><span style=""font-family:'Limon S1'; font-size:20pt"">´</span></p></body></html>"
        IO.File.WriteAllText(Path.Combine(dir, "mails", "mail1.htm"), body)
        ' The same body is also written at the converter's temp-file path combined under dir, the
        ' folder the click runs in.
        IO.File.WriteAllText(Path.Combine(dir, "C:\Temp\temp.htm"), body)
        Environment.SetEnvironmentVariable("OFFICE_STANDIN_OUTLOOK", Path.Combine(dir, "mails"))
        Environment.SetEnvironmentVariable("OFFICE_STANDIN_OUTLOOK_SELECTION", "mail1.htm")
        Try
            Dim form As New Form1()
            ' The current directory is switched to dir inside the callback, just before the click,
            ' so the conversion runs without its data folder.
            RunForm(form, Sub()
                              Environment.CurrentDirectory = dir
                              Click(form, "btnconvert")
                          End Sub)
        Finally
            Environment.SetEnvironmentVariable("OFFICE_STANDIN_OUTLOOK", Nothing)
            Environment.SetEnvironmentVariable("OFFICE_STANDIN_OUTLOOK_SELECTION", Nothing)
        End Try
        ' Exactly one message is shown, and it is not the completion text, so the failure was
        ' reported once.
        Assert.Single(Messages)
        Assert.NotEqual("Conversion Completed.", Messages(0))
        ' The mail file still holds the original body byte for byte, so the failed run wrote
        ' nothing back.
        Assert.Equal(body, IO.File.ReadAllText(Path.Combine(dir, "mails", "mail1.htm")))
    End Sub
End Class
