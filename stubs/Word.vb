' Stand-in for Microsoft Office: the part of Word's object model that the converters call.
' A document opens from, and saves as, simple well-formed HTML (see the README): paragraphs of
' spans, and marked parts for header, footer, comments, footnotes, shapes, WordArt, hyperlinks
' and tables of contents.
Imports System.IO
Imports System.Xml
Imports OfficeStandIn

Namespace Microsoft.Office.Interop.Word

    Public Enum WdAlertLevel
        wdAlertsNone = 0
        wdAlertsAll = -1
    End Enum

    Public Enum WdFindWrap
        wdFindStop = 0
        wdFindContinue = 1
        wdFindAsk = 2
    End Enum

    Public Enum WdHeaderFooterIndex
        wdHeaderFooterPrimary = 1
    End Enum

    Public Enum WdInlineShapeType
        wdInlineShapePicture = 3
    End Enum

    Public Enum WdSaveFormat
        wdFormatDocument = 0
        wdFormatHTML = 8
    End Enum

    Public Interface _Application
        Sub Quit(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
    End Interface

    Public Class Application
        Implements _Application

        Public ReadOnly Property Name As String = "Microsoft Word"
        Public ReadOnly Property CommandBars As New Microsoft.Office.Core.CommandBars()
        Public ReadOnly Property Documents As New Documents(Me)
        Public Property Visible As Boolean
        Public Property DisplayAlerts As WdAlertLevel = WdAlertLevel.wdAlertsAll
        Friend Active As Document

        Public ReadOnly Property ActiveDocument As Document
            Get
                If Active Is Nothing Then Throw New InvalidOperationException("No document is open.")
                Return Active
            End Get
        End Property

        Public Sub New()
            Running.Add(Me)
        End Sub

        ''' <summary>
        ''' SaveChanges, OriginalFormat and RouteDocument are ignored here, so every open document
        ''' is dropped unsaved. Word's Quit saves or prompts as SaveChanges asks.
        ''' </summary>
        Public Sub Quit(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing) Implements _Application.Quit
            Documents.List.Clear()
            Active = Nothing
            Running.Remove(Me)
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Documents
        Inherits Items(Of Document)
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        ''' <summary>
        ''' ConfirmConversions and ReadOnly are ignored, and the file must be the well-formed markup
        ''' that Load reads. Word opens its own formats and honours ReadOnly.
        ''' </summary>
        Public Function Open(FileName As Object, Optional ConfirmConversions As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Document
            Dim doc As New Document(app)
            doc.Load(CStr(FileName))
            List.Add(doc)
            app.Active = doc
            Return doc
        End Function
    End Class

    Public Interface _Document
        Sub Close(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
    End Interface

    Public Class Document
        Implements _Document

        Private ReadOnly app As Application
        Friend ReadOnly Main As New Story()
        Friend Header, Footer As Story
        Public ReadOnly Property Comments As New Items(Of Comment)
        Public ReadOnly Property Footnotes As New Items(Of Footnote)
        Public ReadOnly Property Shapes As New Items(Of Shape)
        Public ReadOnly Property InlineShapes As New Items(Of InlineShape)
        Public ReadOnly Property Hyperlinks As New Items(Of Hyperlink)
        Public ReadOnly Property TablesOfContents As New Items(Of TableOfContents)
        Public ReadOnly Property Envelope As New Envelope()
        Public Property FullName As String = ""
        Public Property Saved As Boolean = True

        Friend Sub New(app As Application)
            Me.app = app
            Main.OnChange = AddressOf Touch
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return System.IO.Path.GetFileName(FullName)
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return System.IO.Path.GetDirectoryName(FullName)
            End Get
        End Property

        Public ReadOnly Property Content As Range
            Get
                Return New Range(Me, Main, 0, Main.Chars.Count)
            End Get
        End Property

        Public Function Range(Optional Start As Object = Nothing, Optional [End] As Object = Nothing) As Range
            Dim s As Integer = If(Start Is Nothing, 0, CInt(Start))
            Dim e As Integer = If([End] Is Nothing, Main.Chars.Count, CInt([End]))
            Return New Range(Me, Main, s, e)
        End Function

        Public ReadOnly Property Sections As New Sections(Me)

        Public Sub Activate()
            app.Active = Me
        End Sub

        Public Sub Save()
            Write(FullName)
            Saved = True
        End Sub

        ''' <summary>
        ''' FileFormat only decides whether the "_files" folder is made, and the file is always
        ''' written as this markup. Password, LockComments and the other options are ignored. In
        ''' Word, wdFormatDocument writes a Word document and the options take effect.
        ''' </summary>
        Public Sub SaveAs(Optional FileName As Object = Nothing, Optional FileFormat As Object = Nothing, Optional LockComments As Object = Nothing,
                          Optional Password As Object = Nothing, Optional AddToRecentFiles As Object = Nothing, Optional WritePassword As Object = Nothing,
                          Optional ReadOnlyRecommended As Object = Nothing, Optional EmbedTrueTypeFonts As Object = Nothing,
                          Optional SaveNativePictureFormat As Object = Nothing, Optional SaveFormsData As Object = Nothing,
                          Optional SaveAsAOCELetter As Object = Nothing)
            FullName = System.IO.Path.GetFullPath(CStr(FileName))
            Save()
            ' Saved as a web page, a document gets a folder for its supporting files beside it.
            If Equals(FileFormat, WdSaveFormat.wdFormatHTML) Then Directory.CreateDirectory(System.IO.Path.ChangeExtension(FullName, Nothing) & "_files")
        End Sub

        ''' <summary>
        ''' SaveChanges is ignored here, so closing drops unsaved edits without saving or prompting.
        ''' Word saves or prompts as SaveChanges asks.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing) Implements _Document.Close
            app.Documents.List.Remove(Me)
            If app.Active Is Me Then app.Active = If(app.Documents.Count > 0, app.Documents(app.Documents.Count), Nothing)
        End Sub

        Friend Sub Touch()
            Saved = False
        End Sub

        ' ---- reading the HTML file ----

        Friend Sub Load(path As String)
            FullName = System.IO.Path.GetFullPath(path)
            Dim x As New XmlDocument() With {.PreserveWhitespace = True}
            x.LoadXml(File.ReadAllText(FullName))
            Dim body As XmlNode = If(x.SelectSingleNode("//body"), x.DocumentElement)
            Dim base As New TextChar()
            For Each el As XmlElement In body.SelectNodes("*")
                Dim cls As String = " " & el.GetAttribute("class") & " "
                If el.LocalName = "p" Then
                    ReadParagraph(el, Main, base)
                ElseIf cls.Contains(" header ") Then
                    Header = ReadParagraphs(el, base)
                ElseIf cls.Contains(" footer ") Then
                    Footer = ReadParagraphs(el, base)
                ElseIf cls.Contains(" toc ") Then
                    Dim a As New Anchor With {.Start = Main.Chars.Count}
                    For Each p As XmlElement In el.SelectNodes("p")
                        ReadParagraph(p, Main, base)
                    Next
                    a.End = Main.Chars.Count
                    TablesOfContents.List.Add(New TableOfContents(Me, a))
                ElseIf cls.Contains(" wordart ") Then
                    Shapes.List.Add(New Shape(Nothing, New TextEffect(el, base)))
                ElseIf cls.Contains(" shape ") Then
                    Dim st As Story = ReadParagraphs(el, base)
                    Shapes.List.Add(New Shape(New TextFrame(New Range(Me, st, 0, st.Chars.Count)), Nothing))
                End If
            Next
            Saved = True
        End Sub

        Private Function ReadParagraphs(el As XmlElement, base As TextChar) As Story
            Dim st As New Story() With {.OnChange = AddressOf Touch}
            For Each p As XmlElement In el.SelectNodes("p")
                ReadParagraph(p, st, base)
            Next
            Return st
        End Function

        Private Sub ReadParagraph(p As XmlElement, st As Story, base As TextChar)
            Dim f As TextChar = RunMarkup.Styled(p, base)
            ReadInline(p, st, f)
            st.Chars.Add(f.CopyWith(ChrW(13)))
        End Sub

        Private Sub ReadInline(node As XmlNode, st As Story, f As TextChar)
            For Each n As XmlNode In node.ChildNodes
                If TypeOf n Is XmlText OrElse TypeOf n Is XmlWhitespace OrElse TypeOf n Is XmlSignificantWhitespace Then
                    If n.Value.Trim() = "" AndAlso n.Value.Contains(vbLf) Then Continue For
                    For Each c As Char In n.Value.Replace(vbCr, "").Replace(vbLf, " ")
                        st.Chars.Add(f.CopyWith(c))
                    Next
                ElseIf TypeOf n Is XmlElement Then
                    Dim el As XmlElement = CType(n, XmlElement)
                    Dim cls As String = el.GetAttribute("class")
                    Dim ef As TextChar = RunMarkup.Styled(el, f)
                    If cls = "comment" OrElse cls = "footnote" Then
                        Dim inner As New Story() With {.OnChange = AddressOf Touch}
                        If cls = "footnote" Then inner.Chars.Add(ef.CopyWith(ChrW(2))) : inner.Chars.Add(ef.CopyWith(" "c))
                        Dim textStart As Integer = inner.Chars.Count
                        ReadInline(el, inner, ef)
                        Dim mark As Anchor = AddMark(st, f, If(cls = "footnote", ChrW(2), ChrW(5)))
                        If cls = "footnote" Then
                            Footnotes.List.Add(New Footnote(New Range(Me, inner, textStart, inner.Chars.Count), New Range(Me, Main, mark)))
                        Else
                            Comments.List.Add(New Comment(New Range(Me, inner, 0, inner.Chars.Count), New Range(Me, Main, mark)))
                        End If
                    ElseIf cls = "wordart" Then
                        InlineShapes.List.Add(New InlineShape(New Range(Me, Main, AddMark(st, f, ChrW(1))), New TextEffect(el, f)))
                    ElseIf el.LocalName = "a" Then
                        Dim a As New Anchor With {.Start = st.Chars.Count}
                        ReadInline(el, st, ef)
                        a.End = st.Chars.Count
                        st.Anchors.Add(a)
                        Hyperlinks.List.Add(New Hyperlink(New Range(Me, Main, a), el.GetAttribute("href")))
                    Else
                        ReadInline(el, st, ef)
                    End If
                End If
            Next
        End Sub

        Private Function AddMark(st As Story, f As TextChar, c As Char) As Anchor
            Dim a As New Anchor With {.Start = st.Chars.Count, .End = st.Chars.Count + 1, .Mark = True}
            st.Chars.Add(f.CopyWith(c))
            st.Anchors.Add(a)
            Return a
        End Function

        ' ---- writing the HTML file ----

        Private Sub Write(path As String)
            Dim settings As New XmlWriterSettings() With {.Indent = True, .OmitXmlDeclaration = True}
            Using w As XmlWriter = XmlWriter.Create(path, settings)
                w.WriteStartElement("html")
                w.WriteStartElement("body")
                If Header IsNot Nothing Then WritePart(w, "header", Header)
                If Footer IsNot Nothing Then WritePart(w, "footer", Footer)
                Dim i As Integer = 0
                While i < Main.Chars.Count
                    Dim e As Integer = ParagraphEnd(Main, i)
                    Dim toc As TableOfContents = TablesOfContents.List.Find(Function(t) t.Range.Start = i)
                    If toc IsNot Nothing Then
                        w.WriteStartElement("div")
                        w.WriteAttributeString("class", "toc")
                        While i < toc.Range.End AndAlso i < Main.Chars.Count
                            e = ParagraphEnd(Main, i)
                            WriteParagraph(w, Main, i, e)
                            i = e
                        End While
                        w.WriteEndElement()
                    Else
                        WriteParagraph(w, Main, i, e)
                        i = e
                    End If
                End While
                For Each sh As Shape In Shapes.List
                    If sh.TextFrame Is Nothing Then
                        sh.TextEffect.Write(w, "div")
                    Else
                        WritePart(w, "shape", sh.TextFrame.TextRange.StoryOf)
                    End If
                Next
                w.WriteEndElement()
                w.WriteEndElement()
            End Using
        End Sub

        Private Shared Function ParagraphEnd(st As Story, i As Integer) As Integer
            While i < st.Chars.Count AndAlso st.Chars(i).Ch <> ChrW(13)
                i += 1
            End While
            Return Math.Min(i + 1, st.Chars.Count)
        End Function

        Private Sub WritePart(w As XmlWriter, cls As String, st As Story)
            w.WriteStartElement("div")
            w.WriteAttributeString("class", cls)
            Dim i As Integer = 0
            While i < st.Chars.Count
                Dim e As Integer = ParagraphEnd(st, i)
                WriteParagraph(w, st, i, e)
                i = e
            End While
            w.WriteEndElement()
        End Sub

        Private Sub WriteParagraph(w As XmlWriter, st As Story, s As Integer, e As Integer)
            w.WriteStartElement("p")
            Dim last As Integer = If(e > s AndAlso st.Chars(e - 1).Ch = ChrW(13), e - 1, e)
            If last < e Then w.WriteAttributeString("style", RunMarkup.Style(st.Chars(last)))
            Dim runStart As Integer = s
            For i As Integer = s To last
                Dim marks As Boolean = (i < last AndAlso st.Chars(i).Ch < " "c)
                Dim opens As Hyperlink = If(st Is Main, Hyperlinks.List.Find(Function(h) h.Range.Start = i AndAlso h.Range.End > i), Nothing)
                Dim closes As Hyperlink = If(st Is Main, Hyperlinks.List.Find(Function(h) h.Range.End = i AndAlso h.Range.Start < i), Nothing)
                If marks OrElse opens IsNot Nothing OrElse closes IsNot Nothing OrElse i = last Then
                    RunMarkup.WriteRuns(w, st.Chars, runStart, i)
                    runStart = i
                End If
                If closes IsNot Nothing Then w.WriteEndElement()
                If opens IsNot Nothing Then
                    w.WriteStartElement("a")
                    w.WriteAttributeString("href", opens.Address)
                End If
                If marks Then
                    WriteMark(w, i)
                    runStart = i + 1
                End If
            Next
            w.WriteEndElement()
        End Sub

        Private Sub WriteMark(w As XmlWriter, i As Integer)
            Dim c As Comment = Comments.List.Find(Function(x) x.Reference.Start = i)
            Dim fn As Footnote = Footnotes.List.Find(Function(x) x.Reference.Start = i)
            Dim il As InlineShape = InlineShapes.List.Find(Function(x) x.Range.Start = i)
            If c IsNot Nothing Then
                w.WriteStartElement("span")
                w.WriteAttributeString("class", "comment")
                RunMarkup.WriteRuns(w, c.Range.StoryOf.Chars, 0, c.Range.StoryOf.Chars.Count)
                w.WriteEndElement()
            ElseIf fn IsNot Nothing Then
                w.WriteStartElement("span")
                w.WriteAttributeString("class", "footnote")
                RunMarkup.WriteRuns(w, fn.Range.StoryOf.Chars, 2, fn.Range.StoryOf.Chars.Count)
                w.WriteEndElement()
            ElseIf il IsNot Nothing Then
                il.TextEffect.Write(w, "span")
            End If
        End Sub
    End Class

    Public Class Range
        Private ReadOnly doc As Document
        Friend ReadOnly StoryOf As Story
        Private s, e As Integer
        Private ReadOnly anchor As Anchor
        Friend FoundStart As Integer = -1, FoundEnd As Integer = -1

        Friend Sub New(doc As Document, st As Story, s As Integer, e As Integer)
            Me.doc = doc
            StoryOf = st
            Me.s = st.Clamp(s)
            Me.e = Math.Max(Me.s, st.Clamp(e))
        End Sub

        ''' <summary>
        ''' A range that follows an anchored span as the story changes.
        ''' </summary>
        Friend Sub New(doc As Document, st As Story, a As Anchor)
            Me.New(doc, st, a.Start, a.End)
            anchor = a
        End Sub

        Public Property Start As Integer
            Get
                Return If(anchor Is Nothing, s, anchor.Start)
            End Get
            Set(value As Integer)
                SetRange(value, Math.Max(value, [End]))
            End Set
        End Property

        Public Property [End] As Integer
            Get
                Return If(anchor Is Nothing, e, anchor.End)
            End Get
            Set(value As Integer)
                SetRange(Math.Min(Start, value), value)
            End Set
        End Property

        Public Sub SetRange(Start As Integer, [End] As Integer)
            s = StoryOf.Clamp(Start)
            e = Math.Max(s, StoryOf.Clamp([End]))
            If anchor IsNot Nothing Then anchor.Start = s : anchor.End = e
        End Sub

        Public Property Text As String
            Get
                Return StoryOf.Text(Start, [End])
            End Get
            Set(value As String)
                Dim st As Integer = Start
                StoryOf.Replace(st, [End], If(value, ""))
                SetRange(st, st + If(value, "").Length)
                StoryOf.OnChange()
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public ReadOnly Property Characters As Characters
            Get
                Return New Characters(doc, Me)
            End Get
        End Property

        ''' <summary>
        ''' This is read-only here. In Word, FormattedText can also be set, which copies text
        ''' together with its formatting into the range.
        ''' </summary>
        Public ReadOnly Property FormattedText As Range
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Each Range object holds its own ParagraphFormat, so a set Alignment stays on that object
        ''' only and never reaches the characters or the saved file. In Word it aligns the
        ''' paragraphs of the range.
        ''' </summary>
        Public ReadOnly Property ParagraphFormat As New ParagraphFormat()

        Public ReadOnly Property Find As Find
            Get
                Return New Find(Me)
            End Get
        End Property

        Friend Function CharsOf() As List(Of TextChar)
            Return StoryOf.Chars.GetRange(Start, [End] - Start)
        End Function
    End Class

    Public Class Characters
        Private ReadOnly doc As Document
        Private ReadOnly r As Range

        Friend Sub New(doc As Document, r As Range)
            Me.doc = doc
            Me.r = r
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return r.End - r.Start
            End Get
        End Property

        ''' <summary>
        ''' An index outside 1 to Count is clamped to the story and gives no error. Word raises an
        ''' error for an index out of range.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As Range
            Get
                Return New Range(doc, r.StoryOf, r.Start + index - 1, r.Start + index)
            End Get
        End Property

        Public ReadOnly Property Last As Range
            Get
                Return Item(Count)
            End Get
        End Property
    End Class

    Public Class ParagraphFormat
        Public Property Alignment As Integer
    End Class

    ''' <summary>
    ''' A range's font. Read over characters that differ, Name gives "" and the numbers give
    ''' 9999999, as Word does.
    ''' </summary>
    Public Class Font
        Private Const Undefined As Integer = 9999999
        Private ReadOnly r As Range

        Friend Sub New(r As Range)
            Me.r = r
        End Sub

        Private Function Read(Of T)(pick As Func(Of TextChar, T), mixed As T) As T
            Dim cs As List(Of TextChar) = r.CharsOf()
            If cs.Count = 0 Then
                If r.Start < r.StoryOf.Chars.Count Then Return pick(r.StoryOf.Chars(r.Start))
                Return mixed
            End If
            Dim v As T = pick(cs(0))
            For Each c As TextChar In cs
                If Not Equals(pick(c), v) Then Return mixed
            Next
            Return v
        End Function

        Private Sub Apply(change As Action(Of TextChar))
            For Each c As TextChar In r.CharsOf()
                change(c)
            Next
            r.StoryOf.OnChange()
        End Sub

        ''' <summary>
        ''' A flag reads as -1 (True) or 0; setting 9999999 leaves it as it is.
        ''' </summary>
        Private Function ReadFlag(pick As Func(Of TextChar, Boolean)) As Integer
            Return Read(Function(c) If(pick(c), -1, 0), Undefined)
        End Function

        ''' <summary>
        ''' Any value other than 0 and 9999999 sets the flag to True. So wdToggle (9999998) turns
        ''' the flag on rather than toggling it as in Word.
        ''' </summary>
        Private Sub SetFlag(value As Integer, change As Action(Of TextChar, Boolean))
            If value <> Undefined Then Apply(Sub(c) change(c, value <> 0))
        End Sub

        Public Property Name As String
            Get
                Return Read(Function(c) c.FontName, "")
            End Get
            Set(value As String)
                Apply(Sub(c) c.FontName = value)
            End Set
        End Property

        Public Property Size As Single
            Get
                Return Read(Function(c) c.Size, CSng(Undefined))
            End Get
            Set(value As Single)
                Apply(Sub(c) c.Size = value)
            End Set
        End Property

        Public Property SizeBi As Single
            Get
                Return Read(Function(c) c.SizeBi, CSng(Undefined))
            End Get
            Set(value As Single)
                Apply(Sub(c) c.SizeBi = value)
            End Set
        End Property

        Public Property Bold As Integer
            Get
                Return ReadFlag(Function(c) c.Bold)
            End Get
            Set(value As Integer)
                SetFlag(value, Sub(c, v) c.Bold = v)
            End Set
        End Property

        Public Property Italic As Integer
            Get
                Return ReadFlag(Function(c) c.Italic)
            End Get
            Set(value As Integer)
                SetFlag(value, Sub(c, v) c.Italic = v)
            End Set
        End Property

        Public Property Underline As Integer
            Get
                Return Read(Function(c) If(c.Underline, 1, 0), Undefined)
            End Get
            Set(value As Integer)
                ' Any nonzero value gives a plain underline, which reads back as 1. Word keeps the
                ' kind of underline asked for, such as double or dotted, and reads it back.
                If value <> Undefined Then Apply(Sub(c) c.Underline = (value <> 0))
            End Set
        End Property

        Public Property Color As Integer
            Get
                ' Unformatted characters read 0 here. Word reports automatic colour as
                ' wdColorAutomatic (-16777216).
                Return Read(Function(c) c.Color, Undefined)
            End Get
            Set(value As Integer)
                If value <> Undefined Then Apply(Sub(c) c.Color = value)
            End Set
        End Property

        Public Property Superscript As Integer
            Get
                Return ReadFlag(Function(c) c.Superscript)
            End Get
            Set(value As Integer)
                SetFlag(value, Sub(c, v) c.Superscript = v)
            End Set
        End Property

        Public Property Subscript As Integer
            Get
                Return ReadFlag(Function(c) c.Subscript)
            End Get
            Set(value As Integer)
                SetFlag(value, Sub(c, v) c.Subscript = v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The formatting a Find looks for; a criterion left unset matches any character.
    ''' </summary>
    Public Class FindFont
        ''' <summary>
        ''' Only these three criteria exist here. Word's Find.Font offers every font property as a
        ''' criterion.
        ''' </summary>
        Public Property Name As String
        Public Property Superscript As Object
        Public Property Subscript As Object
    End Class

    ''' <summary>
    ''' Finds runs of formatting (the text to find is empty, so, as in Word, nothing is found unless
    ''' Format is on). The search starts at the range's start, or after it when the range is the
    ''' last match; a match moves the range onto it.
    ''' </summary>
    Public Class Find
        Private ReadOnly r As Range
        Public Property Font As New FindFont()
        Public Property Format As Boolean
        Public Property Wrap As WdFindWrap = WdFindWrap.wdFindStop
        Public Property Found As Boolean

        Friend Sub New(r As Range)
            Me.r = r
        End Sub

        Public Sub ClearFormatting()
            Font = New FindFont()
        End Sub

        Private Function Fits(c As TextChar) As Boolean
            If Font.Name IsNot Nothing AndAlso c.FontName <> Font.Name Then Return False
            If Font.Superscript IsNot Nothing AndAlso c.Superscript <> CBool(Font.Superscript) Then Return False
            If Font.Subscript IsNot Nothing AndAlso c.Subscript <> CBool(Font.Subscript) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' FindText and Forward are ignored, and the search always runs forward. Any Wrap other
        ''' than wdFindContinue stops at the story's end. In Word the text is searched for, and
        ''' wdFindAsk asks whether to go on.
        ''' </summary>
        Public Function Execute(Optional FindText As Object = Nothing, Optional Forward As Object = Nothing) As Boolean
            If Not Format Then Found = False : Return False
            Dim from As Integer = If(r.Start = r.FoundStart AndAlso r.End = r.FoundEnd, r.End, r.Start)
            Dim run As Integer() = r.StoryOf.NextRun(from, AddressOf Fits)
            If run Is Nothing AndAlso Wrap = WdFindWrap.wdFindContinue Then run = r.StoryOf.NextRun(0, AddressOf Fits)
            Found = run IsNot Nothing
            If Found Then
                r.SetRange(run(0), run(1))
                r.FoundStart = run(0) : r.FoundEnd = run(1)
            End If
            Return Found
        End Function
    End Class

    ''' <summary>
    ''' A comment or a footnote: its own text, and its mark in the body.
    ''' </summary>
    Public MustInherit Class Note
        Public ReadOnly Property Range As Range
        Public ReadOnly Property Reference As Range

        Friend Sub New(range As Range, reference As Range)
            Me.Range = range
            Me.Reference = reference
        End Sub
    End Class

    Public Class Comment
        Inherits Note

        Friend Sub New(range As Range, reference As Range)
            MyBase.New(range, reference)
        End Sub
    End Class

    Public Class Footnote
        Inherits Note

        Friend Sub New(range As Range, reference As Range)
            MyBase.New(range, reference)
        End Sub
    End Class

    Public Class Sections
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        ''' <summary>
        ''' The index is ignored: any index gives a new Section over the document's single header
        ''' and footer. Word has one section per section break and raises an error for an index
        ''' beyond Sections.Count.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As Section
            Get
                Return New Section(doc)
            End Get
        End Property
    End Class

    Public Class Section
        Public ReadOnly Property Headers As HeadersFooters
        Public ReadOnly Property Footers As HeadersFooters

        Friend Sub New(doc As Document)
            Headers = New HeadersFooters(doc, doc.Header)
            Footers = New HeadersFooters(doc, doc.Footer)
        End Sub
    End Class

    Public Class HeadersFooters
        Private ReadOnly hf As HeaderFooter

        Friend Sub New(doc As Document, st As Story)
            hf = New HeaderFooter(doc, st)
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As HeaderFooter
            Get
                ' Every index gives the same HeaderFooter. Word keeps the primary, first-page and
                ' even-page headers and footers apart.
                Return hf
            End Get
        End Property
    End Class

    Public Class HeaderFooter
        Public ReadOnly Property Exists As Boolean
        Public ReadOnly Property Range As Range

        Friend Sub New(doc As Document, st As Story)
            ' Exists is False and Range is Nothing when the file had no header or footer part. In
            ' Word the primary header and footer always exist and always have a range.
            Exists = st IsNot Nothing
            If Exists Then Range = New Range(doc, st, 0, st.Chars.Count)
        End Sub
    End Class

    ''' <summary>
    ''' The text of a WordArt shape: one font and size for the whole text.
    ''' </summary>
    Public Class TextEffect
        Public Property Text As String
        Public Property FontName As String
        Public Property FontSize As Single

        Friend Sub New(el As XmlElement, base As TextChar)
            Dim f As TextChar = RunMarkup.Styled(el, base)
            Text = el.InnerText
            FontName = f.FontName
            FontSize = f.Size
        End Sub

        Friend Sub Write(w As XmlWriter, element As String)
            w.WriteStartElement(element)
            w.WriteAttributeString("class", "wordart")
            w.WriteAttributeString("style", RunMarkup.Style(New TextChar() With {.FontName = FontName, .Size = FontSize}))
            w.WriteString(Text)
            w.WriteEndElement()
        End Sub
    End Class

    Public Class TextFrame
        Public ReadOnly Property TextRange As Range

        Friend Sub New(r As Range)
            TextRange = r
        End Sub

        Public ReadOnly Property HasText As Integer
            Get
                Return If(TextRange.StoryOf.Chars.Count > 0, -1, 0)
            End Get
        End Property
    End Class

    Public Class Shape
        Public ReadOnly Property TextFrame As TextFrame
        Public ReadOnly Property TextEffect As TextEffect

        Friend Sub New(frame As TextFrame, effect As TextEffect)
            TextFrame = frame
            TextEffect = effect
        End Sub

        Public ReadOnly Property Type As Microsoft.Office.Core.MsoShapeType
            Get
                Return If(TextEffect Is Nothing, Microsoft.Office.Core.MsoShapeType.msoTextBox, Microsoft.Office.Core.MsoShapeType.msoTextEffect)
            End Get
        End Property
    End Class

    Public Class InlineShape
        Public ReadOnly Property Range As Range
        Public ReadOnly Property TextEffect As TextEffect

        Friend Sub New(range As Range, effect As TextEffect)
            Me.Range = range
            TextEffect = effect
        End Sub

        Public ReadOnly Property Type As WdInlineShapeType
            Get
                ' This value is fixed, so an inline WordArt built from a "wordart" span also
                ' reports itself as a picture.
                Return WdInlineShapeType.wdInlineShapePicture
            End Get
        End Property
    End Class

    Public Class Hyperlink
        Public ReadOnly Property Range As Range
        Public ReadOnly Property Address As String

        Friend Sub New(range As Range, address As String)
            Me.Range = range
            Me.Address = address
        End Sub
    End Class

    ''' <summary>
    ''' A table of contents is kept as the paragraphs it holds; with no pages and no heading
    ''' styles here, Update and UpdatePageNumbers leave them as they are.
    ''' </summary>
    Public Class TableOfContents
        Public ReadOnly Property Range As Range

        Friend Sub New(doc As Document, a As Anchor)
            doc.Main.Anchors.Add(a)
            Range = New Range(doc, doc.Main, a)
        End Sub

        Public Sub Update()
        End Sub

        Public Sub UpdatePageNumbers()
        End Sub
    End Class

    Public Class Envelope
        Public Property Vertical As Boolean
    End Class

End Namespace
