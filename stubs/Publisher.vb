' Stand-in for Microsoft Office: the part of Publisher's object model that the Publisher converter
' calls. A publication opens from, and saves as, plain XML (see the README): master pages with a
' header and a footer, and pages of shapes holding runs of text.
Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Core
Imports OfficeStandIn

Namespace Microsoft.Office.Interop.Publisher

    Public Enum PbShapeType
        pbGroup = 6
        pbEmbeddedOLEObject = 7
        pbTextEffect = 15
        pbTextFrame = 17
        pbTable = 19
    End Enum

    Public Enum PbFileFormat
        pbFilePublication = 1
    End Enum

    Public Enum PbSaveOptions
        pbPromptToSaveChanges = 1
    End Enum

    Public Class Application
        Public ReadOnly Property Name As String = "Microsoft Publisher"
        Public ReadOnly Property CommandBars As New Microsoft.Office.Core.CommandBars()
        Public ReadOnly Property Documents As New Items(Of Document)
        Public Property ScreenUpdating As Boolean = True

        Public Sub New()
            Running.Add(Me)
        End Sub

        Public Sub Quit()
            Documents.List.Clear()
            Running.Remove(Me)
        End Sub

        Public ReadOnly Property ActiveDocument As Document
            Get
                If Documents.Count = 0 Then Throw New InvalidOperationException("No publication is open.")
                Return Documents(Documents.Count)
            End Get
        End Property

        ''' <summary>
        ''' ReadOnly, AddToRecentFiles and SaveChanges are ignored here, so Save still writes a
        ''' publication that was opened with ReadOnly set. Publisher opens such a publication
        ''' read-only.
        ''' </summary>
        Public Function Open(Filename As String, Optional [ReadOnly] As Boolean = False, Optional AddToRecentFiles As Boolean = True,
                             Optional SaveChanges As PbSaveOptions = PbSaveOptions.pbPromptToSaveChanges) As Document
            Dim doc As New Document(Me)
            doc.Load(Path.GetFullPath(Filename))
            Documents.List.Add(doc)
            Return doc
        End Function
    End Class

    Public Class Document
        Private ReadOnly app As Application
        Public ReadOnly Property Pages As New Items(Of Page)
        Public ReadOnly Property MasterPages As New MasterPages()
        Public Property FullName As String = ""
        ''' <summary>
        ''' Nothing here sets this to False when pages, shapes or text change, so it stays True
        ''' unless the caller sets it. Publisher, by contrast, gives False once a publication has
        ''' changed since its last save.
        ''' </summary>
        Public Property Saved As Boolean = True

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        Public Sub Save()
            If Not app.Documents.List.Contains(Me) Then Throw New InvalidOperationException("The publication is closed.")
            Write(FullName)
        End Sub

        ''' <summary>
        ''' Format and AddToRecentFiles are ignored here, and the publication is always written as
        ''' this stub's XML. Publisher saves in the format that Format names.
        ''' </summary>
        Public Sub SaveAs(Filename As String, Optional Format As PbFileFormat = PbFileFormat.pbFilePublication, Optional AddToRecentFiles As Boolean = True)
            FullName = Path.GetFullPath(Filename)
            Save()
        End Sub

        Public Sub Close()
            app.Documents.List.Remove(Me)
        End Sub

        Friend Sub Load(file As String)
            FullName = file
            Dim x As New XmlDocument() With {.PreserveWhitespace = True}
            x.LoadXml(System.IO.File.ReadAllText(file))
            For Each el As XmlElement In x.DocumentElement.ChildNodes.OfType(Of XmlElement)()
                Dim p As New Page(el)
                If el.LocalName = "master" Then MasterPages.List.Add(p) Else Pages.List.Add(p)
            Next
        End Sub

        Private Sub Write(file As String)
            Using w As XmlWriter = XmlWriter.Create(file, New XmlWriterSettings() With {.Indent = True})
                w.WriteStartElement("publication")
                For Each p As Page In MasterPages
                    p.Write(w, "master")
                Next
                For Each p As Page In Pages
                    p.Write(w, "page")
                Next
                w.WriteEndElement()
            End Using
        End Sub
    End Class

    Public Class MasterPages
        Inherits Items(Of Page)
    End Class

    ''' <summary>
    ''' A page or a master page: a header, a footer and shapes.
    ''' </summary>
    Public Class Page
        Public ReadOnly Property Header As TextFrame
        Public ReadOnly Property Footer As TextFrame
        Public ReadOnly Property Shapes As New Items(Of Shape)

        Friend Sub New(el As XmlElement)
            Header = New TextFrame(el("header"))
            Footer = New TextFrame(el("footer"))
            For Each s As XmlElement In el.ChildNodes.OfType(Of XmlElement)().Where(Function(e) e.LocalName <> "header" AndAlso e.LocalName <> "footer")
                Shapes.List.Add(New Shape(s))
            Next
        End Sub

        Friend Sub Write(w As XmlWriter, element As String)
            w.WriteStartElement(element)
            Header.Write(w, "header")
            Footer.Write(w, "footer")
            For Each s As Shape In Shapes
                s.Write(w)
            Next
            w.WriteEndElement()
        End Sub
    End Class

    Public Class GroupShapes
        Inherits Items(Of Shape)
    End Class

    ''' <summary>
    ''' A shape is a text box ("shape"), a group, a table or WordArt, by its element.
    ''' </summary>
    Public Class Shape
        Private ReadOnly kind As String
        Private ReadOnly frame As TextFrame
        Public ReadOnly Property GroupItems As New GroupShapes()
        Public ReadOnly Property Table As Table
        Public ReadOnly Property TextEffect As WordArt

        Friend Sub New(el As XmlElement)
            kind = el.LocalName
            Select Case kind
                Case "group" ' as in PowerPoint, a group's items are its shapes at every depth
                    GroupItems.List.AddRange(el.ChildNodes.OfType(Of XmlElement)().Select(Function(e) New Shape(e)).SelectMany(Function(s) If(s.kind = "group", s.GroupItems.List, New List(Of Shape) From {s})))
                Case "table" : Table = New Table(el)
                Case "wordart" : TextEffect = New WordArt(RunMarkup.Styled(el, New TextChar()), el.InnerText)
                Case Else : frame = New TextFrame(el)
            End Select
        End Sub

        Friend Sub Write(w As XmlWriter)
            If frame IsNot Nothing Then
                frame.Write(w, kind)
                Return
            End If
            w.WriteStartElement(kind)
            If TextEffect IsNot Nothing Then
                w.WriteAttributeString("style", RunMarkup.Style(TextEffect.Format))
                w.WriteString(TextEffect.Text)
            Else
                Table?.Write(w)
                For Each s As Shape In GroupItems
                    s.Write(w)
                Next
            End If
            w.WriteEndElement()
        End Sub

        Public ReadOnly Property Type As PbShapeType
            Get
                Select Case kind
                    Case "group" : Return PbShapeType.pbGroup
                    Case "table" : Return PbShapeType.pbTable
                    Case "wordart" : Return PbShapeType.pbTextEffect
                    Case Else : Return PbShapeType.pbTextFrame
                End Select
            End Get
        End Property

        Public ReadOnly Property HasTextFrame As MsoTriState
            Get
                Return If(frame IsNot Nothing, MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
        End Property

        Public ReadOnly Property HasTable As MsoTriState
            Get
                Return If(Table IsNot Nothing, MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
        End Property

        Public ReadOnly Property TextFrame As TextFrame
            Get
                If frame Is Nothing Then Throw New InvalidOperationException("This shape has no text frame.")
                Return frame
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Text in a frame, a header, a footer or a table cell. As in Publisher, it ends with a
    ''' paragraph mark (vbCr), which the file leaves out.
    ''' </summary>
    Public Class TextFrame
        Private ReadOnly story As New Story()

        Friend Sub New(el As XmlElement)
            If el IsNot Nothing Then RunMarkup.ReadRuns(el, story, RunMarkup.Styled(el, New TextChar()))
            story.Chars.Add(If(story.Chars.Count > 0, story.Chars(story.Chars.Count - 1), New TextChar()).CopyWith(vbCr))
        End Sub

        Public ReadOnly Property TextRange As TextRange
            Get
                Return New TextRange(story, 0, story.Chars.Count)
            End Get
        End Property

        Friend Sub Write(w As XmlWriter, element As String)
            w.WriteStartElement(element)
            RunMarkup.WriteRuns(w, story.Chars, 0, story.Chars.Count - 1)
            w.WriteEndElement()
        End Sub
    End Class

    ''' <summary>
    ''' A table of rows of cells (the element's row and cell children), counted row by row.
    ''' </summary>
    Public Class Table
        Public ReadOnly Property Cells As New Items(Of Cell)

        Friend Sub New(el As XmlElement)
            For Each row As XmlElement In el.GetElementsByTagName("row")
                For Each c As XmlElement In row.GetElementsByTagName("cell")
                    Cells.List.Add(New Cell(c, row))
                Next
            Next
        End Sub

        Friend Sub Write(w As XmlWriter)
            Dim row As XmlElement = Nothing
            For Each c As Cell In Cells
                If c.Row IsNot row Then
                    If row IsNot Nothing Then w.WriteEndElement()
                    row = c.Row
                    w.WriteStartElement("row")
                End If
                c.Frame.Write(w, "cell")
            Next
            If row IsNot Nothing Then w.WriteEndElement()
        End Sub
    End Class

    Public Class Cell
        Friend ReadOnly Frame As TextFrame
        Friend ReadOnly Row As XmlElement

        Friend Sub New(el As XmlElement, row As XmlElement)
            Frame = New TextFrame(el)
            Me.Row = row
        End Sub

        Public ReadOnly Property TextRange As TextRange
            Get
                Return Frame.TextRange
            End Get
        End Property
    End Class

    Public Class TextRange
        Inherits Span

        Friend Sub New(st As Story, s As Integer, e As Integer)
            MyBase.New(st, s, e)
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
            Return New TextRange(St, S + Start - 1, S + Start - 1 + Length)
        End Function

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A range's font; its name is Nothing when the characters differ in it, as in Publisher.
    ''' </summary>
    Public Class Font
        Inherits RunFont

        Friend Sub New(r As Span)
            MyBase.New(r)
        End Sub

        Public Shadows Property Name As String
            Get
                For i As Integer = r.S To r.E - 1
                    If r.St.Chars(i).FontName <> First.FontName Then Return Nothing
                Next
                Return First.FontName
            End Get
            Set(value As String)
                MyBase.Name = value
            End Set
        End Property

        Public Property SizeBi As Single
            Get
                Return First.SizeBi
            End Get
            Set(value As Single)
                Apply(Sub(c) c.SizeBi = value)
            End Set
        End Property
    End Class
End Namespace
