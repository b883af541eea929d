Imports PublisherAutomation
Imports Publisher = Microsoft.Office.Interop.Publisher

''' <summary>
''' Converts a stand-in publication opened from a file, as the program does, and checks the rules
''' that the conversion rests on.
''' </summary>
Public Class PublisherConversionTest
    Public Sub New()
        QuitRunning("Publisher")
    End Sub

    ''' <summary>
    ''' The source covers a master header and footer, nested groups, a table cell that opens with
    ''' Arial, wordart, and adjacent Limon S1 and S2 runs.
    ''' </summary>
    Private Const Source As String =
        "<publication><master><header><span style=""font-family:'Limon S1'; font-size:20pt"">´</span></header>" &
        "<footer><span style=""font-family:'Limon R1'; font-size:20pt"">´</span></footer></master>" &
        "<page><shape><span style=""font-family:'Limon S1'; font-size:36pt"">éf¶ExqñaMkMeNIt</span><span style=""font-family:Arial; font-size:18pt""> text</span></shape>" &
        "<group><shape><span style=""font-family:'Khek Wat Sangker'; font-size:20pt"">kS</span></shape>" &
        "<group><shape><span style=""font-family:'ABC-TEXT-05A'; font-size:20pt"">ka</span></shape></group></group>" &
        "<table><row><cell><span style=""font-family:Arial; font-size:12pt"">x</span><span style=""font-family:'ABC-TEXT-05'; font-size:30pt"">á</span></cell><cell>plain</cell></row></table>" &
        "<wordart style=""font-family:'Khek Anlongvill'; font-size:40pt"">kS</wordart>" &
        "<shape><span style=""font-family:'Limon S1'; font-size:20pt"">´</span><span style=""font-family:'Limon S2'; font-size:20pt"">´</span></shape></page></publication>"

    Private Shared Sub AssertRun(r As Publisher.TextRange, text As String, font As String, size As Single)
        ' SizeBi must equal Size, so the conversion sets both sizes.
        Assert.Equal({text, font, CStr(size), CStr(size)}, {r.Text, r.Font.Name, CStr(r.Font.Size), CStr(r.Font.SizeBi)})
    End Sub

    ''' <summary>
    ''' Frame builds a one-shape publication from the given spans and returns its text range.
    ''' </summary>
    Private Shared Function Frame(runs As String) As Publisher.TextRange
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "<publication><page><shape>" & runs & "</shape></page></publication>")
        Return New Publisher.Application().Open(file).Pages(1).Shapes(1).TextFrame.TextRange
    End Function

    <Fact>
    Public Sub ConvertSavesAConvertedCopyAndLeavesTheSource()
        Dim copy As String = ConvertOpenFile("OFFICE_STANDIN_PUBLISHER", "book.pub", Source, Function() New Automation())
        Dim doc As Publisher.Document = New Publisher.Application().Open(copy)

        AssertRun(doc.MasterPages(1).Header.TextRange.Characters(1, 5), "ខ្ញុំ", "Khmer Kep", 10)
        ' The footer's Limon R1 at 20pt becomes Khmer Mool at 10pt, the same halving as the
        ' header's Limon S1.
        AssertRun(doc.MasterPages(1).Footer.TextRange.Characters(1, 5), "ខ្ញុំ", "Khmer Mool", 10)
        Dim shapes As Publisher.Page = doc.Pages(1)
        AssertRun(shapes.Shapes(1).TextFrame.TextRange.Characters(1, 16), "ថ្ងៃខែឆ្នាំកំណើត", "Khmer Kep", 18)
        AssertRun(shapes.Shapes(1).TextFrame.TextRange.Characters(17, 5), " text", "Arial", 18)
        ' Khek Wat Sangker maps to Khmer Mool and keeps 20pt.
        AssertRun(shapes.Shapes(2).GroupItems(1).TextFrame.TextRange.Characters(1, 3), "កាំ", "Khmer Mool", 20)
        ' The group nested inside a group is reached too: ABC-TEXT-05A at 20pt becomes 12pt.
        AssertRun(shapes.Shapes(2).GroupItems(2).TextFrame.TextRange.Characters(1, 2), "កា", "Khmer Kep", 12)
        ' The cell opens with an Arial "x", so the converted run starts at character 2.
        ' ABC-TEXT-05 at 30pt becomes 18pt.
        AssertRun(shapes.Shapes(3).Table.Cells(1).TextRange.Characters(2, 2), "បា", "Khmer Kep", 18)
        ' The plain cell's text, with its paragraph mark, is unchanged.
        Assert.Equal("plain" & vbCr, shapes.Shapes(3).Table.Cells(2).TextRange.Text)
        Assert.Equal({"កាំ", "Khmer Kep"}, {shapes.Shapes(4).TextEffect.Text, shapes.Shapes(4).TextEffect.FontName})
        ' The Limon S1 and S2 runs are converted separately, yet both end up as 10pt Khmer Kep, 10
        ' characters in all.
        AssertRun(shapes.Shapes(5).TextFrame.TextRange.Characters(1, 10), "ខ្ញុំខ្ញុំ", "Khmer Kep", 10)
    End Sub

    ''' <summary>
    ''' After a run the converted copy is both source and target: converting again goes on in
    ''' that copy, open or not, instead of closing it before its SaveAs.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub ConvertingAgainWithTheSourceAsTargetConvertsItInPlace(open As Boolean)
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() & ".pub")
        IO.File.WriteAllText(file, "<publication><page><shape><span style=""font-family:'Limon S1'; font-size:20pt"">´</span></shape></page></publication>")
        ' The target equals the source, so conversion goes on in the file itself.
        RunOn(file, open, file)
        Assert.Equal("Conversion completed.", Messages.Last())
        AssertRun(New Publisher.Application().Open(file).Pages(1).Shapes(1).TextFrame.TextRange.Characters(1, 5), "ខ្ញុំ", "Khmer Kep", 10)
    End Sub

    ''' <summary>
    ''' A publication that can't be opened, or a copy that can't be saved, is reported.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub AFailedOpenOrSaveIsReported(open As Boolean)
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() & ".pub")
        IO.File.WriteAllText(file, If(open, Source, "not a publication"))
        ' With open True the target folder is missing, so the save fails. With open False the file
        ' is not a publication, so opening fails.
        RunOn(file, open, IO.Path.Combine(file & ".missing", "book(Unicode).pub"))
        Assert.Single(Messages)
        Assert.NotEqual("Conversion completed.", Messages(0))
    End Sub

    ''' <summary>
    ''' Converts file into target, with the flags that Browse sets.
    ''' </summary>
    Private Shared Sub RunOn(file As String, open As Boolean, target As String)
        ' The callback sets the flags Browse would set, here for a document rather than a
        ' presentation.
        ConvertInto("OFFICE_STANDIN_PUBLISHER", file, open, target, New Automation(),
                    Sub()
                        hasActiveApplication = True
                        hasActiveDocument = True
                    End Sub)
    End Sub

    ''' <summary>
    ''' The lower-case "limon f1" still maps, so family matching ignores case.
    ''' </summary>
    <Theory>
    <InlineData("Limon S1", "Khmer Kep")>
    <InlineData("limon f1", "Khmer Mool")>
    <InlineData("ABC-HEAD-01", "Khmer Mool")>
    <InlineData("ABC-TEXT-05", "Khmer Kep")>
    <InlineData("ABCTEXTONE", "Khmer Kep")>
    <InlineData("ABCFANCYONE", "Khmer Mool")>
    <InlineData("Khek Wat Sangker", "Khmer Mool")>
    <InlineData("Khek Sambot", "Khmer Kep")>
    <InlineData("Arial", "Arial")>
    <InlineData("Khek Unknown", Nothing)>
    Public Sub GenerateFontNameMapsEachFamilyAndPassesOthers(legacy As String, unicode As String)
        Assert.Equal(unicode, generateFontName(legacy))
    End Sub

    ''' <summary>
    ''' Limon S1 halves (24 to 12), the ABC families take 0.6 (20 to 12, 30 to 18) and Khek Riel
    ''' keeps 20. Only the first character's family counts.
    ''' </summary>
    <Theory>
    <InlineData("Limon S1", 24, 12)>
    <InlineData("ABC-TEXT-05", 20, 12)>
    <InlineData("ABCTEXTONE", 30, 18)>
    <InlineData("Khek Riel", 20, 20)>
    Public Sub GenerateFontSizeScalesByTheFirstCharactersFamily(font As String, size As Single, expected As Single)
        Assert.Equal(expected, generateFontSize(Frame("<span style=""font-family:'" & font & "'; font-size:" & size & "pt"">ab</span>x")), 3)
    End Sub

    ''' <summary>
    ''' A run ends where the legacy font, the colour, bold, italic or underline changes, and
    ''' before a tab or a paragraph mark, which then leaves the legacy font.
    ''' </summary>
    <Theory>
    <InlineData("Limon S1", "Limon S2", 2)>
    <InlineData("Limon S1", "Limon F1", 2)>
    <InlineData("Limon S1; font-style:italic", "Limon S1", 2)>
    <InlineData("ABC-TEXT-05", "ABC-TEXT-05; color:#00FF00", 2)>
    <InlineData("Khek Riel", "Arial", 2)>
    Public Sub SLengthEndsTheRunWhereTheFormatChanges(first As String, second As String, length As Integer)
        Dim r As Publisher.TextRange = Frame("<span style=""font-family:" & first & """>ab</span><span style=""font-family:" & second & """>cd</span>")
        ' Each case ends at 2, Limon S1 into S2 included; the PowerPoint version joins those two.
        Assert.Equal(length, SLength(r, 1))
    End Sub

    <Fact>
    Public Sub ARunStopsBeforeATabOrTheParagraphMark()
        Dim r As Publisher.TextRange = Frame("<span style=""font-family:'Limon S1'"">eK</span>")
        ' The run covers only "eK", not the paragraph mark after it.
        Assert.Equal(2, SLength(r, 1))
        ' The mark at character 3 stays in the default Times New Roman.
        Assert.Equal("Times New Roman", r.Characters(3, 1).Font.Name)
        ' Starting at the tab gives a run of 1.
        Assert.Equal(1, SLength(Frame("<span style=""font-family:'Limon S1'"">a" & vbTab & "b</span>"), 2))
    End Sub

    <Fact>
    Public Sub ARunThatEndsTheFrameIsConvertedWhole()
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "<publication><page><shape><span style=""font-family:'Limon S1'"">eK</span></shape></page></publication>")
        Dim shape As Publisher.Shape = New Publisher.Application().Open(file).Pages(1).Shapes(1)
        ' The run ends at the end of the frame, and the text must still be converted in full.
        ConvertInShape(shape)
        ' The expected text comes from the library's own conversion of the whole "eK" string, plus
        ' the frame's closing paragraph mark.
        Assert.Equal(ConvertToUnicode.toUnicode(New ConversionAssembly.FormatString("eK", "Limon S1")).sentence & vbCr, shape.TextFrame.TextRange.Text)
    End Sub
End Class
