Imports System.IO
Imports WordAutomation
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Converts a stand-in Excel workbook opened from a file, as the program does, and checks the
''' rules that the conversion rests on.
''' </summary>
Public Class ExcelConversionTest
    Public Sub New()
        ' Every Excel that earlier tests left running is quit first, so a conversion cannot attach
        ' to a stale instance.
        QuitRunning("Excel")
    End Sub

    ''' <summary>
    ''' The results below show this 20pt Limon S1 style coming out as Khmer Kep at 10pt.
    ''' </summary>
    Private Const Limon As String = "font-family:'Limon S1'; font-size:20pt"

    ''' <summary>
    ''' The workbook mixes whole-cell styles, multi-run cells, bold against plain runs, two Limon
    ''' variants in one cell, comments, a textbox, WordArt, a chart title and axis title, a sheet
    ''' with no legacy text, and a third sheet holding only a shape.
    ''' </summary>
    Private Const Source As String =
        "<workbook><sheet name=""Sheet1"">" &
        "<cell ref=""A1"" style=""" & Limon & """>éf¶ExqñaMkMeNIt</cell>" &
        "<cell ref=""A2""><span style=""" & Limon & """>´</span><span style=""font-family:Arial""> = </span>" &
        "<span style=""font-family:'Limon F1'; font-size:30pt"">´</span></cell>" &
        "<cell ref=""B1"" style=""font-family:'ABC-TEXT-05'; font-size:12pt"">á</cell>" &
        "<cell ref=""B2"" style=""font-family:'Khek Anlongvill'; font-size:14pt"">kS</cell>" &
        "<cell ref=""C1"" style=""font-family:'Limon S1'; font-size:14pt"">2026</cell>" &
        "<cell ref=""A3""><b style=""" & Limon & """>´</b><span style=""" & Limon & """>´</span></cell>" &
        "<cell ref=""A4""><span style=""" & Limon & """>´</span><span style=""font-family:'Limon S2'; font-size:20pt"">´</span></cell>" &
        "<comment ref=""A1""><span style=""" & Limon & """>´</span></comment>" &
        "<comment ref=""A2""><span style=""" & Limon & """>k</span><span style=""font-family:'Limon R1'; font-size:20pt"">k</span></comment>" &
        "<shape type=""textbox""><span style=""font-family:'ABC-TEXT-05'; font-size:20pt"">á</span></shape>" &
        "<shape type=""wordart"" style=""font-family:'Khek Anlongvill'; font-size:30pt"">kS</shape>" &
        "<shape type=""textbox""><span style=""" & Limon & """>k</span><span style=""font-family:'ABC-TEXT-05'; font-size:20pt"">k</span></shape>" &
        "<chart><title style=""" & Limon & """>´</title><axis type=""value"" style=""" & Limon & """>´</axis></chart>" &
        "</sheet><sheet name=""Sheet2""><cell ref=""A1"">x</cell></sheet>" &
        "<sheet name=""Sheet3""><shape type=""textbox""><span style=""" & Limon & """>k</span></shape></sheet></workbook>"

    ''' <summary>
    ''' The XML is saved under a random .xls name and opened in a new application. Callers reach it
    ''' through the returned application, where Range resolves against the active sheet.
    ''' </summary>
    Private Shared Function Open(xml As String) As Excel.Application
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".xls")
        IO.File.WriteAllText(file, xml)
        Dim app As New Excel.ApplicationClass()
        app.Workbooks.Open(file)
        Return app
    End Function

    Private Shared Sub AssertRun(r As Object, text As String, font As String, size As Double)
        ' Text, font and size are compared as one string array, so a failure shows all three
        ' together. CStr keeps 10.8 as "10.8".
        Assert.Equal({text, font, CStr(size)}, {CStr(r.Text), CStr(r.Font.Name), CStr(r.Font.Size)})
    End Sub

    <Fact>
    Public Sub ConvertSavesAConvertedCopyAndLeavesTheSource()
        ' ConvertOpenFile also asserts that the source file is unchanged and returns the
        ' "book(Unicode).xls" copy.
        Dim copy As String = ConvertOpenFile("OFFICE_STANDIN_EXCEL", "book.xls", Source, Function() New WordAutomation.Form1())
        Dim book As Excel.Workbook = New Excel.ApplicationClass().Workbooks.Open(copy)
        Dim ws As Excel.Worksheet = book.Worksheets(1)
        AssertRun(ws.Range("A1"), "ថ្ងៃខែឆ្នាំកំណើត", "Khmer Kep", 10)
        ' Positions count the converted text. "ខ្ញុំ" is 5 characters, so " = " sits at 6–8 and
        ' the 30pt Limon F1 run starts at 9, where it becomes Khmer Mool at 15.
        AssertRun(ws.Range("A2").Characters(1, 5), "ខ្ញុំ", "Khmer Kep", 10)
        AssertRun(ws.Range("A2").Characters(6, 3), " = ", "Arial", 11)
        AssertRun(ws.Range("A2").Characters(9), "ខ្ញុំ", "Khmer Mool", 15)
        ' 12pt ABC-TEXT-05 scales by 0.6 to 7.2, which is raised to 8.
        AssertRun(ws.Range("B1"), "បា", "Khmer Kep", 8)
        AssertRun(ws.Range("B2"), "កាំ", "Khmer Kep", 14)
        ' Digits in a legacy font still get the new font, and 14pt halves to 7, which is raised to
        ' 8.
        AssertRun(ws.Range("C1"), "2026", "Khmer Kep", 8)
        ' Bold stays on exactly the first five converted characters and does not spread to the
        ' second run.
        Assert.Equal({True, False}, {ws.Range("A3").Characters(1, 5).Font.Bold, ws.Range("A3").Characters(6, 5).Font.Bold})
        ' The Limon S1 and Limon S2 runs both end as Khmer Kep 10 and read back as a single run.
        AssertRun(ws.Range("A4"), "ខ្ញុំខ្ញុំ", "Khmer Kep", 10)
        AssertRun(ws.Comments(2).Shape.TextFrame.Characters(2, 1), "ក", "Khmer Mool", 10)
        AssertRun(ws.Shapes(3).TextFrame.Characters(2, 1), "ក", "Khmer Kep", 12)
        ' -4142 is Excel's no-underline value, so conversion must not leave underline on shape
        ' text.
        Assert.Equal(-4142, ws.Shapes(3).TextFrame.Characters(2, 1).Font.Underline)
        ' Sheet3's textbox is converted too, so conversion must reach beyond the first sheet.
        AssertRun(book.Worksheets(3).Shapes(1).TextFrame, "ក", "Khmer Kep", 10)
        AssertRun(ws.Comments(1).Shape.TextFrame, "ខ្ញុំ", "Khmer Kep", 10)
        AssertRun(ws.Shapes(1).TextFrame, "បា", "Khmer Kep", 12)
        Assert.Equal({-4142, -4142}, {ws.Shapes(1).TextFrame.Font.Underline, ws.Comments(1).Shape.TextFrame.Font.Underline})
        ' WordArt is read through TextEffect, not TextFrame, and both its text and its font are
        ' converted.
        Assert.Equal({"កាំ", "Khmer Kep"}, {ws.Shapes(2).TextEffect.Text, ws.Shapes(2).TextEffect.FontName})
        Dim chart As Excel.Chart = ws.ChartObjects(1).Chart
        AssertRun(chart.ChartTitle, "ខ្ញុំ", "Khmer Kep", 10)
        AssertRun(chart.Axes(Excel.XlAxisType.xlValue).AxisTitle, "ខ្ញុំ", "Khmer Kep", 10)
    End Sub

    <Fact>
    Public Sub OverwritingAnExistingCopyWritesTheSourcesConversionIntoIt()
        Dim copy As String = ConvertOpenFile("OFFICE_STANDIN_EXCEL", "book.xls", "<workbook><sheet name=""Sheet1""><cell ref=""A1"" style=""" & Limon & """>´</cell></sheet></workbook>",
                                             Function() New WordAutomation.Form1(), "<workbook><sheet name=""Old""><cell ref=""A1"">old</cell></sheet></workbook>")
        Dim ws As Excel.Worksheet = New Excel.ApplicationClass().Workbooks.Open(copy).Worksheets(1)
        ' The sheet name must be the source's "Sheet1", which shows the old copy was replaced, not
        ' merged into.
        Assert.Equal("Sheet1", ws.Name)
        AssertRun(ws.Range("A1"), "ខ្ញុំ", "Khmer Kep", 10)
    End Sub

    ''' <summary>
    ''' With the source chosen as the target, the open source is converted in place instead of
    ''' being closed before its SaveAs.
    ''' </summary>
    <Fact>
    Public Sub ConvertingWithTheSourceAsTargetConvertsItInPlace()
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".xls")
        IO.File.WriteAllText(file, "<workbook><sheet name=""Sheet1""><cell ref=""A1"" style=""" & Limon & """>´</cell></sheet></workbook>")
        ConvertInto("OFFICE_STANDIN_EXCEL", file, True, file, New WordAutomation.Form1())
        AssertRun(New Excel.ApplicationClass().Workbooks.Open(file).Worksheets(1).Range("A1"), "ខ្ញុំ", "Khmer Kep", 10)
    End Sub

    ''' <summary>
    ''' A second conversion in the same window attaches to the Excel that the first one started,
    ''' and overwrites an existing target.
    ''' </summary>
    <Fact>
    Public Sub ASecondConversionInTheSameWindowConvertsToo()
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".xls")
        IO.File.WriteAllText(file, "<workbook><sheet name=""Sheet1""><cell ref=""A1"" style=""" & Limon & """>´</cell></sheet></workbook>")
        ' The second target exists beforehand, so the second run has to overwrite it.
        IO.File.WriteAllText(file & "2.xls", "<workbook><sheet name=""Old""><cell ref=""A1"">old</cell></sheet></workbook>")
        Dim form As New WordAutomation.Form1()
        ConvertInto("OFFICE_STANDIN_EXCEL", file, False, file & "1.xls", form)
        ' The same form is reused, so this run must work with the Excel that the first run
        ' started.
        ConvertInto("OFFICE_STANDIN_EXCEL", file, False, file & "2.xls", form)
        ' RunForm clears Messages on each call, so only the second run's messages are checked
        ' here.
        Assert.Equal("Conversion completed!", Messages.Last())
        For Each copy As String In {file & "1.xls", file & "2.xls"}
            AssertRun(New Excel.ApplicationClass().Workbooks.Open(copy).Worksheets(1).Range("A1"), "ខ្ញុំ", "Khmer Kep", 10)
        Next
    End Sub

    <Fact>
    Public Sub AWorkbookThatCannotBeOpenedIsReported()
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".xls")
        IO.File.WriteAllText(file, "not a workbook")
        ConvertInto("OFFICE_STANDIN_EXCEL", file, False, file & "(Unicode).xls", New WordAutomation.Form1())
        ' A file that is not a workbook must raise exactly one message box, and it must not be the
        ' success message.
        Assert.Single(Messages)
        Assert.NotEqual("Conversion completed!", Messages(0))
    End Sub

    <Theory>
    <InlineData("Limon S1", "Khmer Kep")>
    <InlineData("Limon R2", "Khmer Mool")>
    <InlineData("Limon F1", "Khmer Mool")>
    <InlineData("ABC-TEXT-05", "Khmer Kep")>
    <InlineData("ABC-FANCY-01", "Khmer Mool")>
    <InlineData("ABC-HEAD-01", "Khmer Mool")>
    <InlineData("Khek Mool", "Khmer Mool")>
    <InlineData("Khek Riel", "Khmer Kep")>
    <InlineData("Arial", "Arial")>
    <InlineData("Limon", Nothing)>
    <InlineData("Khek Unknown", Nothing)>
    Public Sub GenerateFontNameMapsEachFamilyAndPassesOthers(legacy As String, unicode As String)
        ' The family decides the result. Limon S, Limon R, Limon F, ABC and Khek names map to Kep
        ' or Mool, Arial passes through unchanged, and a bare "Limon" or an unknown Khek name
        ' gives Nothing.
        Assert.Equal(unicode, component.GenerateFontName(legacy))
    End Sub

    <Theory>
    <InlineData("Limon S1", 20, 10)>
    <InlineData("Limon S1", 14, 8)>
    <InlineData("ABC-TEXT-05", 18, 10.8)>
    <InlineData("ABC-TEXT-05", 12, 8)>
    <InlineData("Khek Riel", 6, 6)>
    Public Sub GenerateSizeScalesWithAnEightPointFloor(font As String, size As Double, expected As Double)
        ' Limon S1 halves the size (20 to 10; 14 to 7, raised to 8). ABC-TEXT-05 takes 0.6 (18 to
        ' 10.8; 12 to 7.2, raised to 8). Khek Riel keeps 6. Six-digit precision absorbs float
        ' error in 10.8.
        Assert.Equal(expected, component.GenerateSize(font, size), 6)
    End Sub

    ''' <summary>
    ''' A run ends where the legacy font, the colour, bold, italic or underline changes, so that
    ''' its font name can be read.
    ''' </summary>
    <Theory>
    <InlineData("font-family:'Limon S2'", 2)>
    <InlineData("font-family:'Limon R1'", 2)>
    <InlineData("font-family:'Limon S1'; font-weight:bold", 2)>
    <InlineData("font-family:'Limon S1'; color:#FF0000", 2)>
    <InlineData("font-family:Arial", 2)>
    Public Sub SLengthEndsTheRunWhereTheFormatChanges(second As String, length As Integer)
        Dim cell As Excel.Range = Open("<workbook><sheet><cell ref=""A1""><span style=""font-family:'Limon S1'"">ab</span>" &
                                       "<span style=""" & second & """>cd</span></cell></sheet></workbook>").Range("A1")
        ' From character 1, the run is "ab" for every second style, whether the font, weight,
        ' colour or family changes.
        Assert.Equal(length, component.SLength(cell, 1))
        ' At character 4, the last one, the run length is 1 because it stops at the end of the
        ' text.
        Assert.Equal(1, component.SLength(cell, 4))
    End Sub

    <Fact>
    Public Sub MixedFontsReadAsNullAndFindFollowsTheFindFormatFont()
        Dim app As Excel.Application = Open("<workbook><sheet><cell ref=""A1""><span style=""font-family:'Limon S1'"">a</span>b</cell>" &
                                          "<cell ref=""A2"" style=""font-family:'Limon S1'"">c</cell><cell ref=""B1"" style=""font-family:'Limon S1'"">d</cell></sheet></workbook>")
        Dim ws As Excel.Worksheet = app.ActiveWorkbook.ActiveSheet
        ' A cell whose runs differ in font reports Font.Name as DBNull, so a whole-cell read
        ' cannot tell its legacy font.
        Assert.True(IsDBNull(ws.Range("A1").Font.Name))
        ws.Range("A1").Activate()
        app.FindFormat.Font.Name = "Limon S1"
        ' With SearchFormat set, Find matches only cells whose whole font is FindFormat's font, so
        ' the mixed cell A1 is skipped.
        Dim first As Excel.Range = ws.UsedRange.Find(What:="*", After:=app.ActiveCell, SearchFormat:=True)
        ' Starting after A1, the search gives A2 and B1 and then wraps back to A2. A FindNext loop
        ' must therefore stop when it reaches its first address again.
        Assert.Equal({"$A$2", "$B$1", "$A$2"}, {first.Address, first.FindNext.Address, first.FindNext.FindNext.Address})
        app.FindFormat.Font.Name = "Khmer Kep"
        ' No cell uses Khmer Kep, so Find returns Nothing.
        Assert.Null(ws.UsedRange.Find(What:="*", After:=app.ActiveCell, SearchFormat:=True))
    End Sub
End Class
