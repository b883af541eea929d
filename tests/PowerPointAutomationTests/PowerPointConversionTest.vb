Imports PowerPointAutomation
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

''' <summary>
''' Converts a stand-in presentation opened from a file, as the program does, and checks the rules
''' that the conversion rests on.
''' </summary>
Public Class PowerPointConversionTest
    Public Sub New()
        QuitRunning("PowerPoint")
    End Sub

    ''' <summary>
    ''' The source puts legacy text in a master, a slide shape, a group, notes, a table, wordart and
    ''' a diagram, each a container the conversion has to reach.
    ''' </summary>
    Private Const Source As String =
        "<presentation><master><shape><span style=""font-family:'Limon F1'; font-size:40pt"">´</span></shape></master>" &
        "<slide><shape><span style=""font-family:'Limon S1'; font-size:36pt"">éf¶ExqñaMkMeNIt</span><span style=""font-family:Arial; font-size:18pt""> text</span></shape>" &
        "<group><shape><span style=""font-family:'Khek Anlongvill'; font-size:20pt"">kS</span></shape></group>" &
        "<notes><shape><span style=""font-family:'Khek Anlongvill'; font-size:20pt"">kS</span></shape></notes></slide>" &
        "<slide><table><row><cell><span style=""font-family:'ABC-TEXT-05'; font-size:30pt"">á</span></cell><cell>plain</cell></row></table>" &
        "<wordart style=""font-family:'ABC-TEXT-05'; font-size:40pt"">á</wordart>" &
        "<diagram type=""venn""><node><span style=""font-family:'Limon S1'; font-size:20pt"">´</span></node></diagram></slide></presentation>"

    ''' <summary>
    ''' Text, font and size are compared as one array, so a failure shows all three at once.
    ''' </summary>
    Private Shared Sub AssertRun(r As PowerPoint.TextRange, text As String, font As String, size As Single)
        Assert.Equal({text, font, CStr(size)}, {r.Text, r.Font.Name, CStr(r.Font.Size)})
    End Sub

    ''' <summary>
    ''' Frame builds a one-shape presentation from the given spans and returns its text range. It
    ''' also replaces myApp with the new instance.
    ''' </summary>
    Private Shared Function Frame(runs As String) As PowerPoint.TextRange
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "<presentation><slide><shape>" & runs & "</shape></slide></presentation>")
        myApp = New PowerPoint.Application()
        Return myApp.Presentations.Open(file).Slides(1).Shapes(1).TextFrame.TextRange
    End Function

    <Fact>
    Public Sub ConvertSavesAConvertedCopyAndLeavesTheSource()
        ' The copy's path is returned, and the source file is left as it was written.
        Dim copy As String = ConvertOpenFile("OFFICE_STANDIN_POWERPOINT", "deck.ppt", Source, Function() New Automation())
        Dim p As PowerPoint.Presentation = New PowerPoint.Application().Presentations.Open(copy)

        Dim box As PowerPoint.TextRange = p.Slides(1).Shapes(1).TextFrame.TextRange
        ' Limon S1 at 36pt becomes Khmer Kep at 18pt over the 16 converted characters.
        AssertRun(box.Characters(1, 16), "ថ្ងៃខែឆ្នាំកំណើត", "Khmer Kep", 18)
        ' The Arial run starts at character 17 (Characters is 1-based) and keeps its font and
        ' size.
        AssertRun(box.Characters(17, 5), " text", "Arial", 18)
        ' The converted frame gets 1.5 line spacing.
        Assert.Equal(1.5F, box.ParagraphFormat.SpaceWithin)
        AssertRun(p.Slides(1).Shapes(2).GroupItems(1).TextFrame.TextRange, "កាំ", "Khmer Kep", 20)
        AssertRun(p.Slides(1).NotesPage.Shapes(1).TextFrame.TextRange, "កាំ", "Khmer Kep", 20)
        ' The master's Limon F1 at 40pt becomes Khmer Mool at 20pt.
        AssertRun(p.SlideMaster.Shapes(1).TextFrame.TextRange, "ខ្ញុំ", "Khmer Mool", 20)
        AssertRun(p.Slides(2).Shapes(1).Table.Cell(1, 1).Shape.TextFrame.TextRange, "បា", "Khmer Kep", 18)
        ' The plain cell keeps the default Times New Roman 12.
        AssertRun(p.Slides(2).Shapes(1).Table.Cell(1, 2).Shape.TextFrame.TextRange, "plain", "Times New Roman", 12)
        Assert.Equal({"បា", "Khmer Kep"}, {p.Slides(2).Shapes(2).TextEffect.Text, p.Slides(2).Shapes(2).TextEffect.FontName})
        ' A diagram node in Limon S1 at 20pt becomes Khmer Kep at 10pt.
        AssertRun(p.Slides(2).Shapes(3).Diagram.Nodes(1).TextShape.TextFrame.TextRange, "ខ្ញុំ", "Khmer Kep", 10)
    End Sub

    ''' <summary>
    ''' After a stopped run the converted copy is both source and target: converting again goes on
    ''' in that copy, open or not, instead of closing it before its SaveAs.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub ConvertingAgainWithTheSourceAsTargetConvertsItInPlace(open As Boolean)
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() & ".ppt")
        IO.File.WriteAllText(file, "<presentation><slide><shape><span style=""font-family:'Limon S1'; font-size:20pt"">´</span></shape></slide></presentation>")
        ' The target equals the source, so conversion must happen in that file, open or closed.
        RunOn(file, open, file)
        ' Last is used because an in-place run may show other messages before the final one.
        Assert.Equal("Conversion completed.", Messages.Last())
        AssertRun(New PowerPoint.Application().Presentations.Open(file).Slides(1).Shapes(1).TextFrame.TextRange, "ខ្ញុំ", "Khmer Kep", 10)
    End Sub

    ''' <summary>
    ''' A presentation that can't be opened, or a copy that can't be saved, is reported.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub AFailedOpenOrSaveIsReported(open As Boolean)
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() & ".ppt")
        IO.File.WriteAllText(file, If(open, Source, "not a presentation"))
        ' With open True the source is valid but the target folder does not exist, so the save
        ' fails. With open False the file is not a presentation, so opening fails.
        RunOn(file, open, IO.Path.Combine(file & ".missing", "deck(Unicode).ppt"))
        Assert.Single(Messages)
        ' A failure shows one message, never the completion text.
        Assert.NotEqual("Conversion completed.", Messages(0))
    End Sub

    ''' <summary>
    ''' Converts file into target, with the flags that Browse sets.
    ''' </summary>
    Private Shared Sub RunOn(file As String, open As Boolean, target As String)
        ' The callback sets the two flags that Browse would set before Convert runs.
        ConvertInto("OFFICE_STANDIN_POWERPOINT", file, open, target, New Automation(),
                    Sub()
                        hasActiveApplication = True
                        hasActivePresentation = True
                    End Sub)
    End Sub

    ''' <summary>
    ''' Each legacy family maps to Khmer Kep or Khmer Mool. A non-Khmer font passes through
    ''' unchanged, and an unlisted Khek family gives Nothing.
    ''' </summary>
    <Theory>
    <InlineData("Limon S1", "Khmer Kep")>
    <InlineData("Limon R1", "Khmer Mool")>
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
    ''' Limon S1 halves (36 to 18, 10 to 5), ABCTEXTONE takes 0.6 (30 to 18) and Khek Riel keeps 20.
    ''' The trailing default-font "x" shows that only the first character's family counts.
    ''' </summary>
    <Theory>
    <InlineData("Limon S1", 36, 18)>
    <InlineData("Limon S1", 10, 5)>
    <InlineData("ABCTEXTONE", 30, 18)>
    <InlineData("Khek Riel", 20, 20)>
    Public Sub GenerateSizeScalesByTheFirstCharactersFamily(font As String, size As Single, expected As Single)
        ' The comparison uses 3 decimal places, which allows for Single rounding.
        Assert.Equal(expected, generatesize(Frame("<span style=""font-family:'" & font & "'; font-size:" & size & "pt"">ab</span>x")), 3)
    End Sub

    <Theory>
    <InlineData("Limon S1", "Limon S2", 4)>
    <InlineData("Limon S1", "Limon F1", 2)>
    <InlineData("Limon S1; font-weight:bold", "Limon S1", 2)>
    <InlineData("Limon S1; color:#0000FF", "Limon S1", 2)>
    <InlineData("ABC-TEXT-05", "ABCTEXTONE", 4)>
    <InlineData("Khek Riel", "Arial", 2)>
    Public Sub SLengthEndsTheRunWhereTheFormatChanges(first As String, second As String, length As Integer)
        ' Each span holds 2 characters. Limon S1 running into S2, or ABC-TEXT-05 into ABCTEXTONE,
        ' continues as one run of 4. Limon F1, bold, colour or Arial end the run at 2.
        Dim r As PowerPoint.TextRange = Frame("<span style=""font-family:" & first & """>ab</span><span style=""font-family:" & second & """>cd</span>")
        Assert.Equal(length, SLength(r, 1))
        ' Starting at character 4, the last one, gives a run of 1.
        Assert.Equal(1, SLength(r, 4))
        Assert.Equal(1, SLength(Frame("<span style=""font-family:'Limon S1'"">a" & vbTab & "b</span>"), 2))
        ' Starting at the tab gives 1, and so does starting at character 1, because the run stops
        ' before the tab.
        Assert.Equal(1, SLength(Frame("<span style=""font-family:'Limon S1'"">a" & vbTab & "b</span>"), 1))
    End Sub

    <Theory>
    <InlineData("Limon S1", True)>
    <InlineData("ABCTEXTONE", True)>
    <InlineData("Khek Riel", True)>
    <InlineData("Arial", False)>
    <InlineData("Limon", False)>
    Public Sub IfKhmerFontKnowsTheLegacyFamilies(font As String, khmer As Boolean)
        ' Only a full family name counts, so "Limon" alone is not Khmer.
        Assert.Equal(khmer, ifKhmerfont(font))
    End Sub
End Class
