' Stand-in for Microsoft Office: the part of Excel's object model that the Excel converter calls.
' A workbook opens from, and saves as, plain XML (see the README): sheets of cells, comments,
' shapes and charts, each holding runs of text.
Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Core
Imports OfficeStandIn

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
        xlSeriesAxis = 3
    End Enum

    Public Enum XlFindLookIn
        xlFormulas = -4123
    End Enum

    Public Enum XlLookAt
        xlWhole = 1
    End Enum

    Public Enum XlSearchOrder
        xlByColumns = 2
    End Enum

    Public Enum XlSearchDirection
        xlNext = 1
    End Enum

    Public Class Application
        Public ReadOnly Property Name As String = "Microsoft Excel"
        Public ReadOnly Property CommandBars As New Microsoft.Office.Core.CommandBars()
        Public ReadOnly Property Workbooks As New Workbooks(Me)
        Public ReadOnly Property FindFormat As New CellFormat()
        Public Property Visible As Boolean
        Public Property ScreenUpdating As Boolean = True
        Friend Active As Workbook

        Public Sub New()
            Running.Add(Me)
        End Sub

        Public Sub Quit()
            Workbooks.List.Clear()
            Active = Nothing
            Running.Remove(Me)
        End Sub

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Active
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Return Active.ActiveSheet.Current
            End Get
        End Property

        Public Function Range(Cell1 As Object) As Range
            Return Active.ActiveSheet.Range(Cell1)
        End Function
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    ''' <summary>
    ''' The format that Find looks for when SearchFormat is set: a font name.
    ''' </summary>
    Public Class CellFormat
        Friend ReadOnly Format As New TextChar() With {.FontName = Nothing}

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Function() New List(Of TextChar) From {Format})
            End Get
        End Property
    End Class

    Public Class Workbooks
        Inherits Items(Of Workbook)
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        ''' <summary>
        ''' Opening a workbook that is already open gives that workbook.
        ''' </summary>
        Public Function Open(Filename As String) As Workbook
            Dim full As String = Path.GetFullPath(Filename)
            Dim book As Workbook = List.Find(Function(b) b.FullName = full)
            If book Is Nothing Then
                book = New Workbook(app)
                book.Load(full)
                List.Add(book)
            End If
            app.Active = book
            Return book
        End Function
    End Class

    Public Class Workbook
        Friend Shared ReadOnly Plain As New TextChar() With {.FontName = "Calibri", .Size = 11, .SizeBi = 11}
        Friend ReadOnly App As Application
        Public ReadOnly Property Worksheets As New Items(Of Worksheet)
        Public Property FullName As String = ""
        Friend Active As Worksheet

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(FullName)
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return Active
            End Get
        End Property

        Public Sub Save()
            If Not App.Workbooks.List.Contains(Me) Then Throw New InvalidOperationException("The workbook is closed.")
            Write(FullName)
        End Sub

        Public Sub SaveAs(Filename As Object)
            FullName = Path.GetFullPath(CStr(Filename))
            Save()
        End Sub

        ''' <summary>
        ''' SaveChanges is ignored and nothing is written, unlike Excel, which saves the workbook
        ''' first when SaveChanges is True.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            App.Workbooks.List.Remove(Me)
            If App.Active Is Me Then App.Active = If(App.Workbooks.Count > 0, App.Workbooks(App.Workbooks.Count), Nothing)
        End Sub

        Private Shared Function Frame(el As XmlElement) As TextFrame
            Dim st As New Story()
            RunMarkup.ReadRuns(el, st, RunMarkup.Styled(el, Plain))
            Return New TextFrame(st)
        End Function

        Friend Sub Load(file As String)
            FullName = file
            Dim x As New XmlDocument() With {.PreserveWhitespace = True}
            x.LoadXml(System.IO.File.ReadAllText(file))
            For Each se As XmlElement In x.DocumentElement.GetElementsByTagName("sheet")
                Dim ws As New Worksheet(Me) With {.Name = se.GetAttribute("name")}
                For Each el As XmlElement In se.ChildNodes.OfType(Of XmlElement)()
                    Select Case el.LocalName
                        Case "cell"
                            Dim rc() As Integer = CellRef(el.GetAttribute("ref"))
                            RunMarkup.ReadRuns(el, ws.Cell(rc(0), rc(1)), RunMarkup.Styled(el, Plain))
                        Case "comment"
                            ws.Comments.List.Add(New Comment(el.GetAttribute("ref"), New Shape(MsoShapeType.msoTextBox, Frame(el), Nothing)))
                        Case "shape"
                            Dim kind As String = el.GetAttribute("type")
                            If kind = "wordart" Then
                                ws.Shapes.List.Add(New Shape(MsoShapeType.msoTextEffect, Nothing, New TextEffect(RunMarkup.Styled(el, Plain), el.InnerText)))
                            Else
                                ws.Shapes.List.Add(New Shape(If(kind = "autoshape", MsoShapeType.msoAutoShape, If(kind = "callout", MsoShapeType.msoCallout, MsoShapeType.msoTextBox)), Frame(el), Nothing))
                            End If
                        Case "chart"
                            Dim ch As New Chart()
                            For Each part As XmlElement In el.ChildNodes.OfType(Of XmlElement)()
                                If part.LocalName = "title" Then
                                    ch.ChartTitle = New ChartTitle(Frame(part).Own)
                                Else
                                    ch.Titles([Enum].Parse(GetType(XlAxisType), "xl" & part.GetAttribute("type"), True)) = New AxisTitle(Frame(part).Own)
                                End If
                            Next
                            ws.Charts.List.Add(New ChartObject(ch))
                    End Select
                Next
                Worksheets.List.Add(ws)
            Next
            Active = Worksheets(1)
        End Sub

        Private Sub Write(file As String)
            Using w As XmlWriter = XmlWriter.Create(file, New XmlWriterSettings() With {.Indent = True})
                w.WriteStartElement("workbook")
                For Each ws As Worksheet In Worksheets
                    w.WriteStartElement("sheet")
                    w.WriteAttributeString("name", ws.Name)
                    For Each kv As KeyValuePair(Of Long, Story) In ws.Cells.OrderBy(Function(c) c.Key)
                        If kv.Value.Chars.Count > 0 Then WritePart(w, "cell", "ref", ColumnName(CInt(kv.Key Mod Key)) & (kv.Key \ Key), kv.Value)
                    Next
                    For Each c As Comment In ws.Comments
                        WritePart(w, "comment", "ref", c.Ref, c.Shape.TextFrame.Own)
                    Next
                    For Each s As Shape In ws.Shapes
                        If s.TextEffect IsNot Nothing Then
                            w.WriteStartElement("shape")
                            w.WriteAttributeString("type", "wordart")
                            w.WriteAttributeString("style", RunMarkup.Style(s.TextEffect.Format))
                            w.WriteString(s.TextEffect.Text)
                            w.WriteEndElement()
                        Else
                            WritePart(w, "shape", "type", s.Type.ToString().Substring(3).ToLowerInvariant(), s.TextFrame.Own)
                        End If
                    Next
                    For Each co As ChartObject In ws.Charts
                        w.WriteStartElement("chart")
                        If co.Chart.HasTitle Then WritePart(w, "title", Nothing, Nothing, co.Chart.ChartTitle.Own)
                        For Each t As KeyValuePair(Of XlAxisType, AxisTitle) In co.Chart.Titles
                            WritePart(w, "axis", "type", t.Key.ToString().Substring(2).ToLowerInvariant(), t.Value.Own)
                        Next
                        w.WriteEndElement()
                    Next
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
            End Using
        End Sub

        Private Shared Sub WritePart(w As XmlWriter, element As String, attribute As String, value As String, st As Story)
            w.WriteStartElement(element)
            If attribute IsNot Nothing Then w.WriteAttributeString(attribute, value)
            RunMarkup.WriteRuns(w, st.Chars, 0, st.Chars.Count)
            w.WriteEndElement()
        End Sub
    End Class

    Public Class Worksheet
        Friend ReadOnly Book As Workbook
        Friend ReadOnly Cells As New Dictionary(Of Long, Story)
        Friend ReadOnly Charts As New Items(Of ChartObject)
        Friend Current As Range
        Public Property Name As String
        Public ReadOnly Property Comments As New Items(Of Comment)
        Public ReadOnly Property Shapes As New Items(Of Shape)

        Friend Sub New(book As Workbook)
            Me.Book = book
            Current = New Range(Me, 1, 1, 1, 1)
        End Sub

        Friend Function Cell(row As Integer, column As Integer) As Story
            Dim k As Long = row * Key + column
            If Not Cells.ContainsKey(k) Then Cells(k) = New Story()
            Return Cells(k)
        End Function

        Public Sub Activate()
            Book.Active = Me
        End Sub

        ''' <summary>
        ''' The smallest block that holds every cell with text (A1 when there is none).
        ''' </summary>
        Public ReadOnly Property UsedRange As Range
            Get
                ' Only cells that hold text count here, unlike Excel, whose used range also takes
                ' in cells that carry only formatting.
                Dim used As List(Of Long) = Cells.Where(Function(c) c.Value.Chars.Count > 0).Select(Function(c) c.Key).ToList()
                If used.Count = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Return New Range(Me, CInt(used.Min() \ Key), CInt(used.Min(Function(k) k Mod Key)), CInt(used.Max() \ Key), CInt(used.Max(Function(k) k Mod Key)))
            End Get
        End Property

        ''' <summary>
        ''' A cell or a block by its address: "A1", "$A$1" or "$A$1:$C$3".
        ''' </summary>
        Public Function Range(Cell1 As Object) As Range
            Dim parts() As String = CStr(Cell1).Replace("$", "").Split(":"c)
            Dim a() As Integer = CellRef(parts(0)), b() As Integer = CellRef(parts(parts.Length - 1))
            Return New Range(Me, a(0), a(1), b(0), b(1))
        End Function

        ''' <summary>
        ''' With no index (or Missing), the collection; else one chart object.
        ''' </summary>
        Public Function ChartObjects(Optional Index As Object = Nothing) As Object
            If Index Is Nothing OrElse TypeOf Index Is System.Reflection.Missing Then Return Charts
            Return Charts(CInt(Index))
        End Function
    End Class

    ''' <summary>
    ''' A block of cells of a sheet, or the text of a shape, comment or title (Own).
    ''' </summary>
    Public Class Range
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer
        Friend ReadOnly Own As Story
        Friend Counting As String = "cells"
        Private searchIn As Range
        Private findWhat As String
        Private findFormat As Boolean

        Friend Sub New(sheet As Worksheet, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
            Me.Sheet = sheet
            Me.Row1 = row1 : Me.Col1 = col1 : Me.Row2 = row2 : Me.Col2 = col2
        End Sub

        Friend Sub New(st As Story)
            Own = st
        End Sub

        Friend ReadOnly Property StoryOf As Story
            Get
                Return If(Own, Sheet.Cell(Row1, Col1))
            End Get
        End Property

        Friend Function CharsOf() As List(Of TextChar)
            If Own IsNot Nothing Then Return Own.Chars
            Dim all As New List(Of TextChar)
            For r As Integer = Row1 To Row2
                For c As Integer = Col1 To Col2
                    Dim st As Story = Nothing
                    If Sheet.Cells.TryGetValue(r * Key + c, st) Then all.AddRange(st.Chars)
                Next
            Next
            Return all
        End Function

        Public ReadOnly Property Address As String
            Get
                Dim a As String = "$" & ColumnName(Col1) & "$" & Row1
                If Row2 <> Row1 OrElse Col2 <> Col1 Then a &= ":$" & ColumnName(Col2) & "$" & Row2
                Return a
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes only the top-left cell, and can be set, unlike Excel, where Text is
        ''' read-only and gives Null over a block whose cells show different text.
        ''' </summary>
        Public Property Text As String
            Get
                Return StoryOf.Text(0, StoryOf.Chars.Count)
            End Get
            Set(value As String)
                StoryOf.Replace(0, StoryOf.Chars.Count, value)
            End Set
        End Property

        ''' <summary>
        ''' A number for a cell whose text is one, else the text.
        ''' </summary>
        Public Property Value As Object
            Get
                ' An empty cell gives "" here, unlike Excel, which gives Empty, and a block gives
                ' its top-left cell's value where Excel gives a two-dimensional array.
                If IsNumeric(Text) Then Return CDbl(Text)
                Return Text
            End Get
            Set(value As Object)
                Text = CStr(value)
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(AddressOf CharsOf)
            End Get
        End Property

        ''' <summary>
        ''' Length characters from Start (1-based); with no length, to the end.
        ''' </summary>
        Public Function Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
            Dim st As Story = StoryOf
            Dim s As Integer = If(Start Is Nothing, 0, CInt(Start) - 1)
            Dim e As Integer = If(Length Is Nothing, st.Chars.Count, s + CInt(Length))
            Return New Characters(st, s, e)
        End Function

        ''' <summary>
        ''' The number of cells, or of rows or columns for Rows and Columns.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Select Case Counting
                    Case "rows" : Return Row2 - Row1 + 1
                    Case "columns" : Return Col2 - Col1 + 1
                    Case Else : Return (Row2 - Row1 + 1) * (Col2 - Col1 + 1)
                End Select
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                ' Rows and Columns change only what Count counts; indexing the result still gives
                ' one cell, unlike Excel, where Rows(2) is the whole second row of the block.
                Return New Range(Sheet, Row1, Col1, Row2, Col2) With {.Counting = "rows"}
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, Row1, Col1, Row2, Col2) With {.Counting = "columns"}
            End Get
        End Property

        ''' <summary>
        ''' The cell at row and column counted from this block's top-left cell.
        ''' </summary>
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                ' With a single index this steps down the first column, so item 2 of A1:C3 is A2,
                ' unlike Excel, which counts across each row first and gives B1.
                Dim r As Integer = Row1 + CInt(RowIndex) - 1, c As Integer = Col1 + CInt(If(ColumnIndex, 1)) - 1
                Return New Range(Sheet, r, c, r, c)
            End Get
        End Property

        ''' <summary>
        ''' Activates the sheet; the block's top-left cell becomes the active cell.
        ''' </summary>
        Public Sub Activate()
            Sheet.Activate()
            Sheet.Current = Item(1, 1)
        End Sub

        ''' <summary>
        ''' The next cell of this block, by columns after the After cell and wrapping round, whose
        ''' text fits What and, with SearchFormat, whose font is the application's FindFormat
        ''' font; Nothing when there is none.
        ''' </summary>
        Public Function Find(What As Object, Optional After As Object = Nothing, Optional LookIn As Object = Nothing, Optional LookAt As Object = Nothing,
                             Optional SearchOrder As Object = Nothing, Optional SearchDirection As Object = Nothing, Optional MatchCase As Object = Nothing,
                             Optional MatchByte As Object = Nothing, Optional SearchFormat As Object = False) As Range
            ' Only What, After and SearchFormat are used: the search always runs forward by
            ' columns over the whole cell text, whatever LookIn, LookAt, SearchOrder,
            ' SearchDirection, MatchCase or MatchByte ask. What is matched with Like, so #, [ and
            ' ] are patterns too, unlike Excel, where only *, ? and ~ are special.
            findWhat = CStr(What)
            findFormat = CBool(SearchFormat)
            Return FindAfter(If(CType(After, Range), Item(1, 1)))
        End Function

        ''' <summary>
        ''' Goes on with the search that found this cell, from this cell or the After cell.
        ''' </summary>
        Public Function FindNext(Optional After As Object = Nothing) As Range
            ' Only a cell returned by Find or FindNext knows its search; called on the searched
            ' block itself, as is done in Excel, searchIn is Nothing here and the call fails.
            Return searchIn.FindAfter(If(CType(After, Range), Me))
        End Function

        Private Function FindAfter(after As Range) As Range
            Dim height As Integer = Row2 - Row1 + 1, n As Integer = Count
            Dim from As Integer = (after.Col1 - Col1) * height + (after.Row1 - Row1)
            Dim format As Object = Sheet.Book.App.FindFormat.Font.Name
            For k As Integer = 1 To n
                Dim i As Integer = ((from + k) Mod n + n) Mod n
                Dim cell As Range = Item(i Mod height + 1, i \ height + 1)
                If cell.Text <> "" AndAlso cell.Text Like findWhat AndAlso (Not findFormat OrElse Equals(cell.Font.Name, format)) Then
                    cell.searchIn = Me
                    Return cell
                End If
            Next
            Return Nothing
        End Function
    End Class

    Public Class Characters
        Inherits Span

        Friend Sub New(st As Story, s As Integer, e As Integer)
            MyBase.New(st, s, e)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return E - S
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Function() St.Chars.GetRange(S, E - S))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The font of cells or characters. Read over characters that differ, a property gives Null
    ''' (DBNull), as Excel does; an empty cell reads the workbook's plain font.
    ''' </summary>
    Public Class Font
        Private Shared ReadOnly Palette() As Integer = {&H0, &HFFFFFF, &HFF, &HFF00, &HFF0000, &HFFFF, &HFF00FF, &HFFFF00}
        Private ReadOnly chars As Func(Of List(Of TextChar))

        Friend Sub New(chars As Func(Of List(Of TextChar)))
            Me.chars = chars
        End Sub

        Private Function Read(pick As Func(Of TextChar, Object)) As Object
            Dim cs As List(Of TextChar) = chars()
            If cs.Count = 0 Then Return pick(Workbook.Plain)
            Dim v As Object = pick(cs(0))
            For Each c As TextChar In cs
                If Not Equals(pick(c), v) Then Return DBNull.Value
            Next
            Return v
        End Function

        Private Sub Apply(change As Action(Of TextChar))
            For Each c As TextChar In chars()
                change(c)
            Next
        End Sub

        Public Property Name As Object
            Get
                Return Read(Function(c) c.FontName)
            End Get
            Set(value As Object)
                Apply(Sub(c) c.FontName = CStr(value))
            End Set
        End Property

        Public Property Size As Object
            Get
                Return Read(Function(c) CDbl(c.Size))
            End Get
            Set(value As Object)
                Apply(Sub(c) c.Size = CSng(value))
            End Set
        End Property

        Public Property Bold As Object
            Get
                Return Read(Function(c) c.Bold)
            End Get
            Set(value As Object)
                Apply(Sub(c) c.Bold = CBool(value))
            End Set
        End Property

        Public Property Italic As Object
            Get
                Return Read(Function(c) c.Italic)
            End Get
            Set(value As Object)
                Apply(Sub(c) c.Italic = CBool(value))
            End Set
        End Property

        ''' <summary>
        ''' 2 (xlUnderlineStyleSingle) or -4142 (xlUnderlineStyleNone); True sets a single line.
        ''' </summary>
        Public Property Underline As Object
            Get
                Return Read(Function(c) If(c.Underline, 2, -4142))
            End Get
            Set(value As Object)
                Apply(Sub(c) c.Underline = CInt(value) <> 0 AndAlso CInt(value) <> -4142)
            End Set
        End Property

        Public Property Color As Object
            Get
                Return Read(Function(c) CDbl(c.Color))
            End Get
            Set(value As Object)
                Apply(Sub(c) c.Color = CInt(value))
            End Set
        End Property

        ''' <summary>
        ''' The index in the first eight colours of Excel's palette, -4142 for any other colour;
        ''' setting an index outside them leaves the colour as it is.
        ''' </summary>
        Public Property ColorIndex As Object
            Get
                Return Read(Function(c) If(Array.IndexOf(Palette, c.Color) >= 0, Array.IndexOf(Palette, c.Color) + 1, -4142))
            End Get
            Set(value As Object)
                ' Indexes above eight are ignored here, unlike Excel, whose palette has 56
                ' entries.
                If CInt(value) >= 1 AndAlso CInt(value) <= Palette.Length Then Apply(Sub(c) c.Color = Palette(CInt(value) - 1))
            End Set
        End Property

        Public Property Superscript As Object
            Get
                Return Read(Function(c) c.Superscript)
            End Get
            Set(value As Object)
                Apply(Sub(c) c.Superscript = CBool(value))
            End Set
        End Property

        Public Property Subscript As Object
            Get
                Return Read(Function(c) c.Subscript)
            End Get
            Set(value As Object)
                Apply(Sub(c) c.Subscript = CBool(value))
            End Set
        End Property
    End Class

    Public Class TextFrame
        Inherits Range

        Friend Sub New(st As Story)
            MyBase.New(st)
        End Sub
    End Class

    Public Class ChartTitle
        Inherits Range

        Friend Sub New(st As Story)
            MyBase.New(st)
        End Sub
    End Class

    Public Class AxisTitle
        Inherits Range

        Friend Sub New(st As Story)
            MyBase.New(st)
        End Sub
    End Class

    Public Class TextEffect
        Inherits WordArt

        Friend Sub New(format As TextChar, text As String)
            MyBase.New(format, text)
        End Sub

        Public Property FontBold As MsoTriState
            Get
                Return If(Format.Bold, MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
            Set(value As MsoTriState)
                Format.Bold = value <> MsoTriState.msoFalse
            End Set
        End Property

        Public Property FontItalic As MsoTriState
            Get
                Return If(Format.Italic, MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
            Set(value As MsoTriState)
                Format.Italic = value <> MsoTriState.msoFalse
            End Set
        End Property
    End Class

    Public Class Shape
        Public ReadOnly Property Type As MsoShapeType
        Public ReadOnly Property TextFrame As TextFrame
        Public ReadOnly Property TextEffect As TextEffect

        Friend Sub New(type As MsoShapeType, frame As TextFrame, effect As TextEffect)
            Me.Type = type
            TextFrame = frame
            TextEffect = effect
        End Sub
    End Class

    Public Class Comment
        Friend ReadOnly Ref As String
        Public ReadOnly Property Shape As Shape

        Friend Sub New(ref As String, shape As Shape)
            Me.Ref = ref
            Me.Shape = shape
        End Sub

        ''' <summary>
        ''' A read-only property here, unlike Excel, where Text is a method that can also replace
        ''' the comment's text.
        ''' </summary>
        Public ReadOnly Property Text As String
            Get
                Return Shape.TextFrame.Text
            End Get
        End Property
    End Class

    Public Class ChartObject
        Public ReadOnly Property Chart As Chart

        Friend Sub New(chart As Chart)
            Me.Chart = chart
        End Sub
    End Class

    Public Class Chart
        Friend ReadOnly Titles As New Dictionary(Of XlAxisType, AxisTitle)
        Public Property ChartTitle As ChartTitle

        ''' <summary>
        ''' Read-only here, unlike Excel, where setting HasTitle adds or removes the chart title.
        ''' </summary>
        Public ReadOnly Property HasTitle As Boolean
            Get
                Return ChartTitle IsNot Nothing
            End Get
        End Property

        Public Function HasAxis(Optional Index1 As Object = Nothing, Optional Index2 As Object = Nothing) As Boolean
            ' True only for an axis that has a title, unlike Excel, where an axis can exist
            ' without one; Index2, the axis group, is ignored.
            Return Titles.ContainsKey(CType(Index1, XlAxisType))
        End Function

        Public Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As Object = Nothing) As Axis
            ' An axis with no title is not a key, so this throws KeyNotFoundException, unlike
            ' Excel, which gives the axis; AxisGroup is ignored.
            Return New Axis(Titles(CType(Type, XlAxisType)))
        End Function
    End Class

    Public Class Axis
        Public ReadOnly Property AxisTitle As AxisTitle

        Friend Sub New(title As AxisTitle)
            AxisTitle = title
        End Sub
    End Class

    ''' <summary>
    ''' Cell addresses: a cell is kept under row * Key + column.
    ''' </summary>
    Friend Module CellAddress
        Friend Const Key As Long = 100000

        Friend Function ColumnName(column As Integer) As String
            Dim s As String = ""
            While column > 0
                s = ChrW(AscW("A"c) + (column - 1) Mod 26) & s
                column = (column - 1) \ 26
            End While
            Return s
        End Function

        ''' <summary>
        ''' "B3" gives {3, 2}.
        ''' </summary>
        Friend Function CellRef(ref As String) As Integer()
            Dim column As Integer = 0, i As Integer = 0
            ref = ref.ToUpperInvariant()
            While i < ref.Length AndAlso Char.IsLetter(ref(i))
                column = column * 26 + AscW(ref(i)) - AscW("A"c) + 1
                i += 1
            End While
            Return New Integer() {CInt(ref.Substring(i)), column}
        End Function
    End Module
End Namespace
