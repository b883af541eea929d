' Stand-in for Microsoft Office: the text model that every stand-in application shares.
' A story is a list of characters, each with its own formatting. Ranges are views on a story.
Imports System.Text
Imports System.Xml

Namespace OfficeStandIn

    Public Class TextChar
        Public Ch As Char
        Public FontName As String = "Times New Roman"
        Public Size As Single = 12
        Public SizeBi As Single = 12
        Public Bold As Boolean
        Public Italic As Boolean
        Public Underline As Boolean
        Public Color As Integer
        Public Superscript As Boolean
        Public Subscript As Boolean

        Public Function CopyWith(c As Char) As TextChar
            Dim t As TextChar = CType(MemberwiseClone(), TextChar)
            t.Ch = c
            Return t
        End Function

        Public Function SameFormat(o As TextChar) As Boolean
            Return FontName = o.FontName AndAlso Size = o.Size AndAlso Bold = o.Bold AndAlso Italic = o.Italic AndAlso
                Underline = o.Underline AndAlso Color = o.Color AndAlso Superscript = o.Superscript AndAlso Subscript = o.Subscript
        End Function
    End Class

    ''' <summary>
    ''' A 1-based collection, as the Office collections are.
    ''' </summary>
    Public Class Items(Of T)
        Implements IEnumerable
        Friend ReadOnly List As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As T
            Get
                Return List(index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' A view on the characters of a story from S to E; setting its text replaces them.
    ''' </summary>
    Public MustInherit Class Span
        Friend ReadOnly St As Story
        Friend ReadOnly S, E As Integer

        Protected Sub New(st As Story, s As Integer, e As Integer)
            Me.St = st
            Me.S = st.Clamp(s)
            Me.E = st.Clamp(e)
        End Sub

        Public Property Text As String
            Get
                Return St.Text(S, E)
            End Get
            Set(value As String)
                St.Replace(S, E, value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A range's font in PowerPoint and Publisher: read from its first character, set on all of
    ''' them.
    ''' </summary>
    Public Class RunFont
        Friend ReadOnly r As Span

        Friend Sub New(r As Span)
            Me.r = r
        End Sub

        Friend ReadOnly Property First As TextChar
            Get
                Return If(r.S < r.St.Chars.Count, r.St.Chars(r.S), New TextChar())
            End Get
        End Property

        Friend Sub Apply(change As Action(Of TextChar))
            For i As Integer = r.S To r.E - 1
                change(r.St.Chars(i))
            Next
        End Sub

        Private Shared Function Tri(b As Boolean) As Microsoft.Office.Core.MsoTriState
            Return If(b, Microsoft.Office.Core.MsoTriState.msoTrue, Microsoft.Office.Core.MsoTriState.msoFalse)
        End Function

        Public Property Name As String
            Get
                Return First.FontName
            End Get
            Set(value As String)
                Apply(Sub(c) c.FontName = value)
            End Set
        End Property

        Public Property Size As Single
            Get
                Return First.Size
            End Get
            Set(value As Single)
                Apply(Sub(c) c.Size = value)
            End Set
        End Property

        Public ReadOnly Property Bold As Microsoft.Office.Core.MsoTriState
            Get
                Return Tri(First.Bold)
            End Get
        End Property

        Public ReadOnly Property Italic As Microsoft.Office.Core.MsoTriState
            Get
                Return Tri(First.Italic)
            End Get
        End Property

        Public ReadOnly Property Underline As Microsoft.Office.Core.MsoTriState
            Get
                Return Tri(First.Underline)
            End Get
        End Property

        Public ReadOnly Property Superscript As Microsoft.Office.Core.MsoTriState
            Get
                Return Tri(First.Superscript)
            End Get
        End Property

        Public ReadOnly Property Subscript As Microsoft.Office.Core.MsoTriState
            Get
                Return Tri(First.Subscript)
            End Get
        End Property

        Public ReadOnly Property Color As ColorFormat
            Get
                Return New ColorFormat(First.Color)
            End Get
        End Property
    End Class

    Public Class ColorFormat
        Public ReadOnly Property RGB As Integer

        Friend Sub New(rgb As Integer)
            Me.RGB = rgb
        End Sub
    End Class

    ''' <summary>
    ''' The text of a WordArt shape: one format for the whole text.
    ''' </summary>
    Public Class WordArt
        Friend ReadOnly Format As TextChar
        Public Property Text As String

        Friend Sub New(format As TextChar, text As String)
            Me.Format = format
            Me.Text = text
        End Sub

        Public Property FontName As String
            Get
                Return Format.FontName
            End Get
            Set(value As String)
                Format.FontName = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Anchored spans (a hyperlink, a comment mark) move with the edits made before them: text put
    ''' in at a span's start or end joins the span, but not a mark's.
    ''' </summary>
    Public Class Anchor
        Public Start As Integer
        Public [End] As Integer
        Public Mark As Boolean
    End Class

    Public Class Story
        Public ReadOnly Chars As New List(Of TextChar)
        Public ReadOnly Anchors As New List(Of Anchor)
        Public OnChange As Action = Sub()
                                    End Sub

        Public Function Text(s As Integer, e As Integer) As String
            Dim sb As New StringBuilder()
            For i As Integer = s To e - 1
                sb.Append(Chars(i).Ch)
            Next
            Return sb.ToString()
        End Function

        Public Function Clamp(p As Integer) As Integer
            Return Math.Max(0, Math.Min(p, Chars.Count))
        End Function

        ''' <summary>
        ''' Replaces the characters from s to e; the new ones take the formatting of the first one
        ''' replaced (of the one at s, or before it, for an insertion).
        ''' </summary>
        Public Sub Replace(s As Integer, e As Integer, value As String)
            Dim model As TextChar
            If s < Chars.Count Then
                model = Chars(s)
            ElseIf s > 0 Then
                model = Chars(s - 1)
            Else
                model = New TextChar()
            End If
            Chars.RemoveRange(s, e - s)
            For i As Integer = 0 To value.Length - 1
                Chars.Insert(s + i, model.CopyWith(value(i)))
            Next
            Dim delta As Integer = value.Length - (e - s)
            For Each a As Anchor In Anchors
                If a.Start >= e AndAlso (a.Mark OrElse a.Start > s OrElse e > s) Then
                    a.Start += delta
                ElseIf a.Start > s Then
                    a.Start = s
                End If
                If a.End >= e Then
                    a.End += delta
                ElseIf a.End > s Then
                    a.End = s + value.Length
                End If
            Next
        End Sub

        ''' <summary>
        ''' The next run at or after from whose characters all pass the test; Nothing when none.
        ''' </summary>
        Public Function NextRun(from As Integer, test As Func(Of TextChar, Boolean)) As Integer()
            Dim i As Integer = from
            While i < Chars.Count AndAlso Not test(Chars(i))
                i += 1
            End While
            If i >= Chars.Count Then Return Nothing
            Dim j As Integer = i
            While j < Chars.Count AndAlso test(Chars(j))
                j += 1
            End While
            Return New Integer() {i, j}
        End Function
    End Class

    ''' <summary>
    ''' Reads and writes runs as XML: an element's style attribute (font-family, font-size,
    ''' font-weight, font-style, text-decoration, color, vertical-align) and the elements b, i, u,
    ''' sup and sub set the formatting of the text inside it.
    ''' </summary>
    Public Module RunMarkup
        Public Function Styled(el As XmlElement, parent As TextChar) As TextChar
            Dim f As TextChar = parent.CopyWith(" "c)
            Select Case el.LocalName.ToLowerInvariant()
                Case "b", "strong" : f.Bold = True
                Case "i", "em" : f.Italic = True
                Case "u" : f.Underline = True
                Case "sup" : f.Superscript = True
                Case "sub" : f.Subscript = True
            End Select
            For Each decl As String In el.GetAttribute("style").Split(";"c)
                Dim kv() As String = decl.Split(New Char() {":"c}, 2)
                If kv.Length < 2 Then Continue For
                Dim v As String = kv(1).Trim().Trim("'"c, """"c)
                Select Case kv(0).Trim().ToLowerInvariant()
                    Case "font-family" : f.FontName = v
                    Case "font-size" : f.Size = Single.Parse(v.Replace("pt", ""), Globalization.CultureInfo.InvariantCulture) : f.SizeBi = f.Size
                    Case "font-weight" : f.Bold = (v = "bold")
                    Case "font-style" : f.Italic = (v = "italic")
                    Case "text-decoration" : f.Underline = (v = "underline")
                    Case "color" : f.Color = Convert.ToInt32(v.TrimStart("#"c), 16)
                    Case "vertical-align" : f.Superscript = (v = "super") : f.Subscript = (v = "sub")
                End Select
            Next
            Return f
        End Function

        ''' <summary>
        ''' Appends the text inside node to the story, each character formatted by the elements
        ''' around it; white space that holds a line break only lays out the file.
        ''' </summary>
        Public Sub ReadRuns(node As XmlNode, st As Story, f As TextChar)
            For Each n As XmlNode In node.ChildNodes
                If TypeOf n Is XmlElement Then
                    ReadRuns(n, st, Styled(CType(n, XmlElement), f))
                ElseIf TypeOf n Is XmlCharacterData AndAlso Not TypeOf n Is XmlComment AndAlso Not (n.Value.Trim() = "" AndAlso n.Value.Contains(vbLf)) Then
                    For Each ch As Char In n.Value
                        st.Chars.Add(f.CopyWith(ch))
                    Next
                End If
            Next
        End Sub

        Public Function Style(f As TextChar) As String
            Dim s As String = String.Format(Globalization.CultureInfo.InvariantCulture, "font-family:'{0}'; font-size:{1}pt", f.FontName, f.Size)
            If f.Bold Then s &= "; font-weight:bold"
            If f.Italic Then s &= "; font-style:italic"
            If f.Underline Then s &= "; text-decoration:underline"
            If f.Color <> 0 Then s &= "; color:#" & f.Color.ToString("X6")
            If f.Superscript Then s &= "; vertical-align:super"
            If f.Subscript Then s &= "; vertical-align:sub"
            Return s
        End Function

        ''' <summary>
        ''' Writes the characters from s to e as spans, one per run of the same formatting.
        ''' </summary>
        Public Sub WriteRuns(w As XmlWriter, chars As List(Of TextChar), s As Integer, e As Integer)
            Dim i As Integer = s
            While i < e
                Dim j As Integer = i
                While j < e AndAlso chars(j).SameFormat(chars(i))
                    j += 1
                End While
                w.WriteStartElement("span")
                w.WriteAttributeString("style", Style(chars(i)))
                Dim sb As New StringBuilder()
                For k As Integer = i To j - 1
                    sb.Append(chars(k).Ch)
                Next
                w.WriteString(sb.ToString())
                w.WriteEndElement()
                i = j
            End While
        End Sub
    End Module

End Namespace
