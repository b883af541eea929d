' Stand-in for Microsoft Office: the part of PowerPoint's object model that the PowerPoint
' converter calls. A presentation opens from, and saves as, plain XML (see the README): the
' master, the slides and their notes, each a list of shapes holding runs of text.
Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Core
Imports OfficeStandIn

Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpSaveAsFileType
        ppSaveAsPresentation = 1
    End Enum

    Public Class Application
        Public ReadOnly Property Name As String = "Microsoft PowerPoint"
        Public ReadOnly Property CommandBars As New Microsoft.Office.Core.CommandBars()
        Public ReadOnly Property Presentations As New Presentations(Me)
        Public Property Visible As MsoTriState
        Friend Active As Presentation

        Public Sub New()
            Running.Add(Me)
        End Sub

        Public Sub Quit()
            Presentations.List.Clear()
            Active = Nothing
            Running.Remove(Me)
        End Sub

        Public ReadOnly Property ActivePresentation As Presentation
            Get
                If Active Is Nothing Then Throw New InvalidOperationException("No presentation is open.")
                Return Active
            End Get
        End Property
    End Class

    Public Class Presentations
        Inherits Items(Of Presentation)
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        Public Function Open(FileName As String) As Presentation
            Dim p As New Presentation(app)
            p.Load(Path.GetFullPath(FileName))
            List.Add(p)
            app.Active = p
            Return p
        End Function
    End Class

    Public Class Presentation
        Private ReadOnly app As Application
        Public ReadOnly Property Slides As New Items(Of Slide)
        Public ReadOnly Property SlideMaster As New Slide()
        Public Property FullName As String = ""
        ''' <summary>
        ''' Nothing here sets this to msoFalse when slides, shapes or text change, so it stays
        ''' msoTrue unless the caller sets it. PowerPoint, by contrast, gives msoFalse once a
        ''' presentation has changed since its last save.
        ''' </summary>
        Public Property Saved As MsoTriState = MsoTriState.msoTrue

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        Public Sub Save()
            If Not app.Presentations.List.Contains(Me) Then Throw New InvalidOperationException("The presentation is closed.")
            Write(FullName)
        End Sub

        ''' <summary>
        ''' FileFormat and EmbedTrueTypeFonts are ignored here, and the presentation is always
        ''' written as this stub's XML. PowerPoint saves in the format that FileFormat names.
        ''' </summary>
        Public Sub SaveAs(FileName As String, Optional FileFormat As PpSaveAsFileType = PpSaveAsFileType.ppSaveAsPresentation, Optional EmbedTrueTypeFonts As MsoTriState = MsoTriState.msoTriStateMixed)
            FullName = Path.GetFullPath(FileName)
            Save()
        End Sub

        Public Sub Close()
            app.Presentations.List.Remove(Me)
            If app.Active Is Me Then app.Active = If(app.Presentations.Count > 0, app.Presentations(app.Presentations.Count), Nothing)
        End Sub

        Friend Sub Load(file As String)
            FullName = file
            Dim x As New XmlDocument() With {.PreserveWhitespace = True}
            x.LoadXml(System.IO.File.ReadAllText(file))
            For Each el As XmlElement In x.DocumentElement.ChildNodes.OfType(Of XmlElement)()
                If el.LocalName = "master" Then
                    SlideMaster.Shapes.List.AddRange(Shape.ReadAll(el))
                ElseIf el.LocalName = "slide" Then
                    Dim s As New Slide()
                    s.Shapes.List.AddRange(Shape.ReadAll(el))
                    Dim notes As XmlElement = el("notes")
                    If notes IsNot Nothing Then s.NotesPage.Shapes.List.AddRange(Shape.ReadAll(notes))
                    Slides.List.Add(s)
                End If
            Next
        End Sub

        Private Sub Write(file As String)
            Using w As XmlWriter = XmlWriter.Create(file, New XmlWriterSettings() With {.Indent = True})
                w.WriteStartElement("presentation")
                WriteShapes(w, "master", SlideMaster.Shapes)
                For Each s As Slide In Slides
                    w.WriteStartElement("slide")
                    Shape.WriteAll(w, s.Shapes)
                    If s.NotesPage.Shapes.Count > 0 Then WriteShapes(w, "notes", s.NotesPage.Shapes)
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
            End Using
        End Sub

        Private Shared Sub WriteShapes(w As XmlWriter, element As String, shapes As Items(Of Shape))
            w.WriteStartElement(element)
            Shape.WriteAll(w, shapes)
            w.WriteEndElement()
        End Sub
    End Class

    ''' <summary>
    ''' A slide, the slide master or a notes page: a list of shapes.
    ''' </summary>
    Public Class Slide
        Public ReadOnly Property Shapes As New Items(Of Shape)
        Private notes As Slide

        Public ReadOnly Property NotesPage As Slide
            Get
                If notes Is Nothing Then notes = New Slide()
                Return notes
            End Get
        End Property
    End Class

    Public Class GroupShapes
        Inherits Items(Of Shape)
    End Class

    ''' <summary>
    ''' A shape is a text box ("shape"), a group, a table, a diagram or WordArt, by its element.
    ''' </summary>
    Public Class Shape
        Private ReadOnly kind As String
        Private ReadOnly frame As TextFrame
        Public ReadOnly Property GroupItems As New GroupShapes()
        Public ReadOnly Property Table As Table
        Public ReadOnly Property Diagram As Diagram
        Public ReadOnly Property TextEffect As WordArt

        Friend Sub New(el As XmlElement)
            kind = el.LocalName
            Select Case kind
                Case "group" ' as in PowerPoint, a group's items are its shapes at every depth
                    GroupItems.List.AddRange(ReadAll(el).SelectMany(Function(s) If(s.kind = "group", s.GroupItems.List, New List(Of Shape) From {s})))
                Case "table" : Table = New Table(el)
                Case "diagram" : Diagram = New Diagram(el)
                Case "wordart" : TextEffect = New WordArt(RunMarkup.Styled(el, New TextChar()), el.InnerText)
                Case Else
                    frame = New TextFrame(New Story())
                    RunMarkup.ReadRuns(el, frame.Story, RunMarkup.Styled(el, New TextChar()))
                    If el.HasAttribute("spacewithin") Then frame.Paragraphs.SpaceWithin = Single.Parse(el.GetAttribute("spacewithin"), Globalization.CultureInfo.InvariantCulture)
            End Select
        End Sub

        Friend Shared Function ReadAll(parent As XmlElement) As IEnumerable(Of Shape)
            Return parent.ChildNodes.OfType(Of XmlElement)().Where(Function(e) e.LocalName <> "notes").Select(Function(e) New Shape(e)).ToList()
        End Function

        Friend Sub Write(w As XmlWriter)
            w.WriteStartElement(kind)
            If TextEffect IsNot Nothing Then
                w.WriteAttributeString("style", RunMarkup.Style(TextEffect.Format))
                w.WriteString(TextEffect.Text)
            ElseIf frame IsNot Nothing Then
                If frame.Paragraphs.SpaceWithin <> 1 Then w.WriteAttributeString("spacewithin", frame.Paragraphs.SpaceWithin.ToString(Globalization.CultureInfo.InvariantCulture))
                RunMarkup.WriteRuns(w, frame.Story.Chars, 0, frame.Story.Chars.Count)
            Else
                Table?.Write(w)
                Diagram?.Write(w)
                WriteAll(w, GroupItems)
            End If
            w.WriteEndElement()
        End Sub

        Friend Shared Sub WriteAll(w As XmlWriter, shapes As Items(Of Shape))
            For Each s As Shape In shapes
                s.Write(w)
            Next
        End Sub

        Public ReadOnly Property Type As MsoShapeType
            Get
                Select Case kind
                    Case "group" : Return MsoShapeType.msoGroup
                    Case "table" : Return MsoShapeType.msoTable
                    Case "diagram" : Return MsoShapeType.msoDiagram
                    Case "wordart" : Return MsoShapeType.msoTextEffect
                    Case Else : Return MsoShapeType.msoTextBox
                End Select
            End Get
        End Property

        Private Shared Function Tri(b As Boolean) As MsoTriState
            Return If(b, MsoTriState.msoTrue, MsoTriState.msoFalse)
        End Function

        Public ReadOnly Property HasTextFrame As MsoTriState
            Get
                Return Tri(frame IsNot Nothing)
            End Get
        End Property

        Public ReadOnly Property HasTable As MsoTriState
            Get
                Return Tri(Table IsNot Nothing)
            End Get
        End Property

        Public ReadOnly Property HasDiagram As MsoTriState
            Get
                Return Tri(Diagram IsNot Nothing)
            End Get
        End Property

        ''' <summary>
        ''' This is always msoFalse here, even for the shape of a diagram node. PowerPoint gives
        ''' msoTrue for a shape that is a diagram node.
        ''' </summary>
        Public ReadOnly Property HasDiagramNode As MsoTriState
            Get
                Return MsoTriState.msoFalse
            End Get
        End Property

        Public ReadOnly Property TextFrame As TextFrame
            Get
                If frame Is Nothing Then Throw New InvalidOperationException("This shape has no text frame.")
                Return frame
            End Get
        End Property
    End Class

    Public Class TextFrame
        Friend ReadOnly Story As Story
        Friend ReadOnly Paragraphs As New ParagraphFormat()

        Friend Sub New(st As Story)
            Story = st
        End Sub

        Public ReadOnly Property TextRange As TextRange
            Get
                Return New TextRange(Me, 0, Story.Chars.Count)
            End Get
        End Property
    End Class

    Public Class ParagraphFormat
        Public Property SpaceWithin As Single = 1
    End Class

    ''' <summary>
    ''' A table of rows of cells (the element's row and cell children); each cell holds a text box.
    ''' </summary>
    Public Class Table
        Private ReadOnly cells As New List(Of List(Of Shape))

        Friend Sub New(el As XmlElement)
            For Each row As XmlElement In el.GetElementsByTagName("row")
                cells.Add(row.GetElementsByTagName("cell").OfType(Of XmlElement)().Select(Function(c) New Shape(c)).ToList())
            Next
        End Sub

        Public ReadOnly Property Rows As Items(Of List(Of Shape))
            Get
                Dim r As New Items(Of List(Of Shape))
                r.List.AddRange(cells)
                Return r
            End Get
        End Property

        Public ReadOnly Property Columns As Items(Of Shape)
            Get
                Dim c As New Items(Of Shape)
                If cells.Count > 0 Then c.List.AddRange(cells(0))
                Return c
            End Get
        End Property

        Public Function Cell(Row As Integer, Column As Integer) As CellOf
            Return New CellOf(cells(Row - 1)(Column - 1))
        End Function

        Friend Sub Write(w As XmlWriter)
            For Each row As List(Of Shape) In cells
                w.WriteStartElement("row")
                For Each c As Shape In row
                    c.Write(w)
                Next
                w.WriteEndElement()
            Next
        End Sub
    End Class

    Public Class CellOf
        Public ReadOnly Property Shape As Shape

        Friend Sub New(shape As Shape)
            Me.Shape = shape
        End Sub
    End Class

    ''' <summary>
    ''' A diagram of the element's type (venn, target, cycle...) whose node children hold text.
    ''' </summary>
    Public Class Diagram
        Private ReadOnly kind As String
        Public ReadOnly Property Nodes As New Items(Of DiagramNode)

        Friend Sub New(el As XmlElement)
            kind = el.GetAttribute("type")
            For Each n As XmlElement In el.GetElementsByTagName("node")
                Nodes.List.Add(New DiagramNode(New Shape(n)))
            Next
        End Sub

        Public ReadOnly Property Type As MsoDiagramType
            Get
                Return CType([Enum].Parse(GetType(MsoDiagramType), "msoDiagram" & kind, True), MsoDiagramType)
            End Get
        End Property

        Friend Sub Write(w As XmlWriter)
            w.WriteAttributeString("type", kind)
            For Each n As DiagramNode In Nodes
                n.Shape.Write(w)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A diagram node: its text is both its Shape and its TextShape here.
    ''' </summary>
    Public Class DiagramNode
        Public ReadOnly Property Shape As Shape

        Friend Sub New(shape As Shape)
            Me.Shape = shape
        End Sub

        Public ReadOnly Property TextShape As Shape
            Get
                Return Shape
            End Get
        End Property
    End Class

    Public Class TextRange
        Inherits Span
        Private ReadOnly frame As TextFrame

        Friend Sub New(frame As TextFrame, s As Integer, e As Integer)
            MyBase.New(frame.Story, s, e)
            Me.frame = frame
        End Sub

        Public ReadOnly Property Length As Integer
            Get
                Return E - S
            End Get
        End Property

        ''' <summary>
        ''' Length characters from Start (1-based).
        ''' </summary>
        Public Function Characters(Start As Integer, Length As Integer) As TextRange
            Return New TextRange(frame, S + Start - 1, S + Start - 1 + Length)
        End Function

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        ''' <summary>
        ''' Every range of a frame returns the frame's single ParagraphFormat, even a range of a few
        ''' characters. So SpaceWithin set through any range applies to the whole frame, whereas
        ''' PowerPoint applies it only to the paragraphs the range touches.
        ''' </summary>
        Public ReadOnly Property ParagraphFormat As ParagraphFormat
            Get
                Return frame.Paragraphs
            End Get
        End Property
    End Class

    Public Class Font
        Inherits RunFont

        Friend Sub New(r As Span)
            MyBase.New(r)
        End Sub
    End Class
End Namespace
