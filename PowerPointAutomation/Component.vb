''' <summary>
''' Converts text set in legacy Khmer fonts inside an open PowerPoint presentation to Unicode, and
''' gives each converted run one of two Unicode font names. Convert visits the shapes on every
''' slide, the slide master and each notes page. It sends groups through ConvertRecursive and every
''' other shape to ConvertInShape. ConvertInShape scans each text container one character at a time:
''' ifKhmerfont finds a legacy run, SLength measures it, the shared ConversionController translates
''' it, and generatesize and generateFontName restyle it. Every procedure shares the module-level
''' application, presentation and converter objects, and polls the terminator flag so a user can
''' stop a run partway through.
''' </summary>
Module Component
    ' VARIABLES
    Public Browse_Status As Boolean
    Public temp As String
    Public hasActivePresentation As Boolean
    Public hasActiveApplication As Boolean


    ' This variable is used for terminate the excecute
    Public terminator As Boolean = False

    ''' <summary>
    ''' Must be assigned before GetIndexOf or ExistsPresentation is called, because both index its
    ''' Presentations collection directly.
    ''' </summary>
    Public myApp As Microsoft.Office.Interop.PowerPoint.Application
    ''' <summary>
    ''' The presentation that Convert processes; every slide, master and notes lookup goes through
    ''' it, so it must be set before Convert runs.
    ''' </summary>
    Public myPresent As Microsoft.Office.Interop.PowerPoint.Presentation

    ' OBJECTS
    Public ConvertToUnicode As New ConversionAssembly.ConversionController()

    ''' <summary>
    ''' One input object is reused for every run: before each toUnicode call, ConvertInShape
    ''' overwrites both sentence and fontName, so a caller must set both fields every time.
    ''' </summary>
    Public strFSNonUnicode As New ConversionAssembly.FormatString("", "")
    ''' <summary>
    ''' Holds the result of the most recent toUnicode call; ConvertInShape reads its sentence both
    ''' to replace the text and to advance its scan index.
    ''' </summary>
    Public strFSUnicode As ConversionAssembly.FormatString

    ''' <summary>
    ''' Returns the 1-based position in the Presentations collection of the first presentation whose
    ''' FullName equals pPreName exactly, or 0 when none matches, so 0 can be tested as "not open".
    ''' </summary>
    Public Function GetIndexOf(ByVal pPreName As String) As Integer
        Dim vLoop As Integer
        For vLoop = 1 To myApp.Presentations.Count
            If myApp.Presentations(vLoop).FullName = pPreName Then
                Return vLoop
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Does the same exact FullName scan as GetIndexOf but only reports whether a match exists.
    ''' </summary>
    Public Function ExistsPresentation(ByVal pPreName As String) As Boolean

        Dim vLoop As Integer
        For vLoop = 1 To myApp.Presentations.Count
            If myApp.Presentations(vLoop).FullName = pPreName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Runs the whole conversion for myPresent and updates pForm's progress bar and fields. A stop
    ''' through terminator exits with neither the completion message nor the form reset that the
    ''' normal path and the Try failure path both perform.
    ''' </summary>
    Public Sub Convert(ByRef pForm As Automation)

        If terminator = True Then
            Exit Sub
        End If
        Dim vTotalPercent As Double
        Dim vProgress As Double = 0
        Dim vSlideIndex As Integer
        Dim vloop As Integer
        Dim vShape As Microsoft.Office.Interop.PowerPoint.Shape

        ' The bar runs on a 0 to 1000 scale, split evenly across slides: with 3 slides each adds
        ' 333.33, and CInt rounds the running total to 333, 667 and then 1000. With no slides the
        ' loop body never runs and the bar is set straight to 1000.
        vTotalPercent = 1000 / myPresent.Slides.Count
        Try
            For vSlideIndex = 1 To myPresent.Slides.Count
                ' Convert normal slide
                For vloop = 1 To myPresent.Slides(vSlideIndex).Shapes.Count
                    vShape = myPresent.Slides(vSlideIndex).Shapes(vloop)
                    ' Groups are unpacked recursively. Every other slide shape goes to
                    ' ConvertInShape unfiltered, and that method skips OLE objects and any shape
                    ' with no text effect, text frame, table or diagram.
                    If vShape.Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                        ConvertRecursive(vShape.GroupItems)
                    Else
                        ConvertInShape(vShape)
                    End If
                    ' DoEvents keeps the form responsive and lets a cancel click set terminator,
                    ' which is checked right after.
                    Application.DoEvents()
                    If terminator = True Then
                        Exit Sub
                    End If

                Next

                ' Convert slidemaster
                For vloop = 1 To myPresent.SlideMaster.Shapes.Count
                    ' The slide master loop sits inside the slide loop, so the master is rescanned
                    ' once per slide. After the first pass its converted runs carry Khmer Mool or
                    ' Khmer Kep, which ifKhmerfont rejects, so later passes do not convert those
                    ' runs again.
                    vShape = myPresent.SlideMaster.Shapes(vloop)
                    ' The empty first branch skips embedded OLE objects; only shapes with a text
                    ' frame, diagram node, table or text effect are passed on.
                    If vShape.Type = Microsoft.Office.Core.MsoShapeType.msoEmbeddedOLEObject Then
                    ElseIf vShape.HasTextFrame = Microsoft.Office.Core.MsoTriState.msoTrue Then
                        ConvertInShape(vShape)
                    ElseIf vShape.HasDiagramNode = Microsoft.Office.Core.MsoTriState.msoTrue Then
                        ConvertInShape(vShape)
                    ElseIf vShape.HasTable = Microsoft.Office.Core.MsoTriState.msoTrue Then
                        ConvertInShape(vShape)
                    ElseIf vShape.Type = Microsoft.Office.Core.MsoShapeType.msoTextEffect Then
                        ConvertInShape(vShape)
                    End If
                    Application.DoEvents()
                    If terminator = True Then
                        Exit Sub
                    End If
                Next


                ' Convert notepage
                For vloop = 1 To myPresent.Slides(vSlideIndex).NotesPage.Shapes.Count
                    vShape = myPresent.Slides(vSlideIndex).NotesPage.Shapes(vloop)

                    ' Uses the same filter as the slide master loop, applied to this slide's notes
                    ' page.
                    If vShape.Type = Microsoft.Office.Core.MsoShapeType.msoEmbeddedOLEObject Then
                    ElseIf vShape.HasTextFrame = Microsoft.Office.Core.MsoTriState.msoTrue Then
                        ConvertInShape(vShape)
                    ElseIf vShape.HasDiagramNode = Microsoft.Office.Core.MsoTriState.msoTrue Then
                        ConvertInShape(vShape)
                    ElseIf vShape.HasTable = Microsoft.Office.Core.MsoTriState.msoTrue Then
                        ConvertInShape(vShape)
                    ElseIf vShape.Type = Microsoft.Office.Core.MsoShapeType.msoTextEffect Then
                        ConvertInShape(vShape)
                    End If
                    Application.DoEvents()
                    If terminator = True Then
                        Exit Sub
                    End If
                Next


                ' Adds one slide's share only after that slide's shapes, master and notes passes
                ' have all finished.
                vProgress = vProgress + vTotalPercent
                pForm.PBar.Value = CInt(vProgress)
                Application.DoEvents()
                If terminator = True Then
                    Exit Sub
                End If
                
            Next
            ' Forces a full bar whatever rounding left in the running total.
            pForm.PBar.Value = 1000
            MsgBox("Conversion completed.", MsgBoxStyle.Information, "Power Point Khmer Standardization")
            pForm.txtBrowse.Text = ""
            pForm.txtSaveAs.Text = ""
            pForm.btnConvert.Text = "Convert to Unicode"
        Catch ee As Exception
            ' Reports errors raised directly in this method or in ConvertRecursive's group
            ' lookups, then resets the form as on success. Errors thrown inside ConvertInShape's
            ' Try are caught there and do not arrive here.
            MsgBox(ee.Message, MsgBoxStyle.Critical, "Power Point Khmer Standardization")
            pForm.txtBrowse.Text = ""
            pForm.txtSaveAs.Text = ""
            pForm.btnConvert.Text = "Convert to Unicode"
        End Try

    End Sub

    ''' <summary>
    ''' Counts how many characters from pIndexFrom form one run that can be converted together. The
    ''' run ends before a carriage return or tab, or before a character whose family prefix, mapped
    ''' target font, color, bold, italic, underline, superscript or subscript differs from the first
    ''' character. A stop returns 0, the Integer default of Exit Function.
    ''' </summary>
    Public Function SLength(ByVal pTextRange As Microsoft.Office.Interop.PowerPoint.TextRange, ByVal pIndexFrom As Integer) As Integer

        If terminator = True Then
            Exit Function
        End If
        ' Check if first character is newline or tab
        If pTextRange.Characters(pIndexFrom, 1).Text = vbCr Or pTextRange.Characters(pIndexFrom, 1).Text = vbTab Then
            ' A carriage return or tab at the start makes a one-character run, which keeps line
            ' and tab breaks out of longer runs.
            Return 1
        End If

        ' constances
        Dim vfontname As String = pTextRange.Characters(pIndexFrom, 1).Font.Name
        Dim vfontcolorRGB As Integer = pTextRange.Characters(pIndexFrom, 1).Font.Color.RGB
        Dim vfontstyle(5) As Microsoft.Office.Core.MsoTriState
        Dim vGenerateFont As String
        vfontstyle(0) = pTextRange.Characters(pIndexFrom, 1).Font.Bold
        vfontstyle(1) = pTextRange.Characters(pIndexFrom, 1).Font.Italic
        vfontstyle(2) = pTextRange.Characters(pIndexFrom, 1).Font.Underline
        vfontstyle(3) = pTextRange.Characters(pIndexFrom, 1).Font.Superscript
        vfontstyle(4) = pTextRange.Characters(pIndexFrom, 1).Font.Subscript

        ' variables
        Dim vIndexTo As Integer
        vIndexTo = pIndexFrom
        Dim vTextRange As Microsoft.Office.Interop.PowerPoint.TextRange

        ' The last character of the range is always a one-character run.
        If pIndexFrom = pTextRange.Length Then
            Return 1      ' increase by first Charactor
        Else

            ' The first four letters pick the family. A family outside these cases skips all
            ' checks, and the run extends to the end of the range.
            Select Case Left(vfontname, 4)
                Case "Limo"
                    vGenerateFont = generateFontName(pTextRange.Characters(vIndexTo, 1).Font.Name)
                    vIndexTo = pIndexFrom + 1
                    ' For example, starting at index 3 in a 10-character range with a carriage
                    ' return at index 7 and no other change, the loop stops at 7 and returns 4,
                    ' which covers indexes 3 to 6.
                    While vIndexTo <= pTextRange.Length
                        vTextRange = pTextRange.Characters(vIndexTo, 1)
                        If vTextRange.Text = vbCr Or vTextRange.Text = vbTab Then
                            Return vIndexTo - pIndexFrom
                        ElseIf generateFontName(vTextRange.Font.Name) <> vGenerateFont Then
                            Return vIndexTo - pIndexFrom
                        ElseIf Left(vTextRange.Font.Name, 5) <> "Limon" Then
                            ' Besides a change of mapped target font, the run also ends when the
                            ' family itself changes, tested here as the five letters Limon.
                            Return vIndexTo - pIndexFrom
                        ElseIf vTextRange.Font.Color.RGB <> vfontcolorRGB Or _
                            vTextRange.Font.Bold <> vfontstyle(0) Or _
                            vTextRange.Font.Italic <> vfontstyle(1) Or _
                            vTextRange.Font.Underline <> vfontstyle(2) Or _
                            vTextRange.Font.Superscript <> vfontstyle(3) Or _
                            vTextRange.Font.Subscript <> vfontstyle(4) Then
                            Return vIndexTo - pIndexFrom
                        End If
                        vIndexTo = vIndexTo + 1
                        Application.DoEvents()
                        If terminator = True Then
                            Exit Function
                        End If
                    End While
                ' Hyphenated and unhyphenated ABC names share one case; inside the loop, any font
                ' that still starts with ABC and maps to the same target stays in the run.
                Case "ABC-", "ABCH", "ABCF", "ABCT"
                    vGenerateFont = generateFontName(pTextRange.Characters(vIndexTo, 1).Font.Name)
                    vIndexTo = pIndexFrom + 1
                    While vIndexTo <= pTextRange.Length
                        vTextRange = pTextRange.Characters(vIndexTo, 1)
                        If vTextRange.Text = vbCr Or vTextRange.Text = vbTab Then
                            Return vIndexTo - pIndexFrom
                        ElseIf generateFontName(vTextRange.Font.Name) <> vGenerateFont Then
                            Return vIndexTo - pIndexFrom
                        ElseIf Left(vTextRange.Font.Name, 3) <> "ABC" Then
                            Return vIndexTo - pIndexFrom
                        ElseIf vTextRange.Font.Color.RGB <> vfontcolorRGB Or _
                            vTextRange.Font.Bold <> vfontstyle(0) Or _
                            vTextRange.Font.Italic <> vfontstyle(1) Or _
                            vTextRange.Font.Underline <> vfontstyle(2) Or _
                            vTextRange.Font.Superscript <> vfontstyle(3) Or _
                            vTextRange.Font.Subscript <> vfontstyle(4) Then
                            Return vIndexTo - pIndexFrom
                        End If
                        vIndexTo = vIndexTo + 1
                        Application.DoEvents()
                        If terminator = True Then
                            Exit Function
                        End If
                    End While
                Case "Khek"
                    vGenerateFont = generateFontName(pTextRange.Characters(vIndexTo, 1).Font.Name)
                    vIndexTo = pIndexFrom + 1
                    While vIndexTo <= pTextRange.Length
                        vTextRange = pTextRange.Characters(vIndexTo, 1)
                        If vTextRange.Text = vbCr Or vTextRange.Text = vbTab Then
                            Return vIndexTo - pIndexFrom
                        ElseIf generateFontName(vTextRange.Font.Name) <> vGenerateFont Then
                            Return vIndexTo - pIndexFrom
                        ElseIf Left(vTextRange.Font.Name, 5) <> "Khek " Then
                            ' Khek runs require the five-character prefix, including its trailing
                            ' space.
                            Return vIndexTo - pIndexFrom
                        ElseIf vTextRange.Font.Color.RGB <> vfontcolorRGB Or _
                            vTextRange.Font.Bold <> vfontstyle(0) Or _
                            vTextRange.Font.Italic <> vfontstyle(1) Or _
                            vTextRange.Font.Underline <> vfontstyle(2) Or _
                            vTextRange.Font.Superscript <> vfontstyle(3) Or _
                            vTextRange.Font.Subscript <> vfontstyle(4) Then
                            Return vIndexTo - pIndexFrom
                        End If
                        vIndexTo = vIndexTo + 1
                        Application.DoEvents()
                        If terminator = True Then
                            Exit Function
                        End If
                    End While
            End Select
            ' Reached when no boundary appears before the end, or when the family matched no case.
            ' The run then covers pIndexFrom through the last character, so index 4 in a
            ' 9-character range gives 6.
            Return pTextRange.Length - pIndexFrom + 1
        End If

    End Function

    ''' <summary>
    ''' Maps a legacy Khmer font name to Khmer Mool or Khmer Kep, and returns any name that does not
    ''' start with a handled prefix unchanged. A handled prefix with an unrecognised remainder falls
    ''' out of the If and returns Nothing, as does a stop. A name under four characters makes
    ''' Substring throw.
    ''' </summary>
    Public Function generateFontName(ByVal pfontname As String) As String
        Application.DoEvents()
        If terminator = True Then
            Exit Function
        End If

        Dim prefix As String = pfontname.Substring(0, 4)
        If prefix = "Limo" Then

            ' Reads the seventh character (index 6), so a Limo name needs at least seven
            ' characters; F or R maps to Khmer Mool and S maps to Khmer Kep.
            Dim F As String = pfontname.Substring(6, 1)
            If F = "F" OrElse F = "R" Then
                Return "Khmer Mool"
            ElseIf F = "S" Then

                Return "Khmer Kep"
            End If
        ElseIf prefix = "ABC-" Then

            ' Reads the four characters after the hyphen, so ABC-TEXT maps to Khmer Kep and
            ' ABC-HEAD or ABC-FANC maps to Khmer Mool; the name needs at least eight characters.
            Dim t As String = pfontname.Substring(4, 4)
            If t = "FANC" OrElse t = "HEAD" Then
                Return "Khmer Mool"
            ElseIf t = "TEXT" Then

                Return "Khmer Kep"
            End If
        ElseIf prefix = "Khek" Then
            ' A Khek name must match one of the listed full names exactly.
            Select Case pfontname
                Case "Khek Huysavy", "Khek Mool", "Khek Wat Sangker"
                    Return "Khmer Mool"
                Case "Khek Anlongvill", "Khek Battambang", "Khek Riel", "Khek Sambot", "Khek Samreth", "Khek Sangker" _
              , "Khek Sattawat", "Khek Sovannak", "Khek Vannserey"
                    Return "Khmer Kep"

            End Select
        ElseIf prefix = "ABCT" Then
            ' Unhyphenated ABC names are mapped by their fourth letter alone: T gives Khmer Kep,
            ' and H or F gives Khmer Mool.
            Return "Khmer Kep"
        ElseIf prefix = "ABCH" Or prefix = "ABCF" Then
            Return "Khmer Mool"
        Else
            Return (pfontname)
        End If

    End Function

    ''' <summary>
    ''' Walks a group's members, descending into any nested group and sending every other member to
    ''' ConvertInShape. It checks terminator only on entry; after a stop, each remaining member's
    ''' ConvertInShape call returns at once.
    ''' </summary>
    Public Sub ConvertRecursive(ByRef pGroupItem As Microsoft.Office.Interop.PowerPoint.GroupShapes)

        Dim vIndex As Integer
        If terminator = True Then
            Exit Sub
        End If
        For vIndex = 1 To pGroupItem.Count
            If pGroupItem(vIndex).Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                ConvertRecursive(pGroupItem(vIndex).GroupItems)
            Else
                ConvertInShape(pGroupItem(vIndex))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Works out the new point size from the range's first character. Limo fonts halve it and the
    ''' four ABC prefixes take 60 percent, so 24 pt becomes 12 pt and 20 pt becomes 12 pt. Khek and
    ''' all other fonts keep their size, and a stop returns 0.
    ''' </summary>
    Public Function generatesize(ByVal ptextrange As Microsoft.Office.Interop.PowerPoint.TextRange) As Single

        Dim oldsize As Single
        Dim newsize As Single
        Dim prefix As String
        If terminator = True Then
            Exit Function
        End If
        prefix = Left(ptextrange.Characters(1, 1).Font.Name, 4)

        oldsize = ptextrange.Characters(1, 1).Font.Size
        If prefix = "Limo" Then
            newsize = oldsize * 0.5

        ElseIf prefix = "ABC-" Or prefix = "ABCH" Or prefix = "ABCF" Or prefix = "ABCT" Then
            newsize = oldsize * 0.6
        Else
            newsize = oldsize
        End If

        Return newsize

    End Function

    ''' <summary>
    ''' Converts every legacy Khmer run in one shape, in place. A text effect is converted whole.
    ''' Text frames, table cells and diagram nodes are scanned one character at a time, converting
    ''' one run at a time, then line spacing is widened wherever Khmer was found.
    ''' </summary>
    Public Sub ConvertInShape(ByRef pshape As Microsoft.Office.Interop.PowerPoint.Shape)

        ' define for table
        Dim vTable_Column As Integer
        Dim vCharacter_Index As Integer
        Dim vTextRange As Microsoft.Office.Interop.PowerPoint.TextRange
        Dim vTable_Row As Integer
        Dim vCharacter_Length As Integer
        Dim vContainKhmer As Boolean = False

        ' define for Diagram
        Dim vDiagram_Index As Integer

        Dim vFirstCharacter As Microsoft.Office.Interop.PowerPoint.TextRange
        Dim vLength As Integer


        If terminator = True Then
            Exit Sub
        End If
        Try
            ' Embedded OLE objects are left untouched.
            If pshape.Type = Microsoft.Office.Core.MsoShapeType.msoEmbeddedOLEObject Then
                Exit Sub
            ElseIf pshape.Type = Microsoft.Office.Core.MsoShapeType.msoTextEffect Then
                ' A text effect carries a single font name, so its whole text is converted in one
                ' call and renamed, with no size change.
                If ifKhmerfont(pshape.TextEffect.FontName) Then
                    strFSNonUnicode.sentence = pshape.TextEffect.Text
                    strFSNonUnicode.fontName = pshape.TextEffect.FontName
                    strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                    pshape.TextEffect.Text = strFSUnicode.sentence
                    pshape.TextEffect.FontName = generateFontName(strFSNonUnicode.fontName)
                End If

            ElseIf pshape.HasTextFrame Then
                ' convert textframe
                vCharacter_Index = 1
                ' The length is re-read after each conversion because the Unicode text can be
                ' shorter or longer than the legacy text.
                vCharacter_Length = pshape.TextFrame.TextRange.Length
                While vCharacter_Index <= vCharacter_Length
                    ' Each character is tested on its own; a character not in a legacy Khmer font
                    ' just moves the index on by one.
                    vFirstCharacter = pshape.TextFrame.TextRange.Characters(vCharacter_Index, 1)
                    If ifKhmerfont(vFirstCharacter.Font.Name) Then
                        ' if findout Khmer font then perform covert
                        vContainKhmer = True
                        ' vFirstCharacter still points at the run's first character. Its legacy name
                        ' is read below for both the size and the target font.
                        vLength = SLength(pshape.TextFrame.TextRange, vCharacter_Index)
                        vTextRange = pshape.TextFrame.TextRange.Characters(vCharacter_Index, vLength)
                        strFSNonUnicode.sentence = vTextRange.Text
                        strFSNonUnicode.fontName = vFirstCharacter.Font.Name
                        strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                        ' The size is worked out from vFirstCharacter while the run still carries
                        ' its legacy font name, which generatesize uses to choose the factor.
                        vTextRange.Font.Size = generatesize(vFirstCharacter)
                        vTextRange.Font.Name = generateFontName(strFSNonUnicode.fontName)
                        ' The text is replaced last, after the size and font name have been
                        ' applied to the old range.
                        vTextRange.Text = strFSUnicode.sentence
                        ' Together with the +1 below, this moves the index to the last converted
                        ' character. A run converted at index 5 into 3 characters fills 5 to 7;
                        ' the index becomes 6 and then 7. That character, now in a target font,
                        ' fails ifKhmerfont, so the scan moves on to 8.
                        vCharacter_Index = vCharacter_Index + strFSUnicode.sentence.Length - 2
                        vCharacter_Length = pshape.TextFrame.TextRange.Length
                    End If
                    vCharacter_Index = vCharacter_Index + 1
                    Application.DoEvents()
                    If terminator = True Then
                        Exit Sub
                    End If
                End While
                ' To solve Text looks like it has no bottom margin because its line spacing is too large
                If vContainKhmer Then
                    ' Line spacing is set on the shape's whole text range, not only on the
                    ' converted runs.
                    pshape.TextFrame.TextRange.ParagraphFormat.SpaceWithin = 1.5
                End If

            ElseIf pshape.HasTable Then

                ' convert table
                For vTable_Row = 1 To pshape.Table.Rows.Count
                    ' Each cell is scanned the same way as a text frame, with its own length and
                    ' index.
                    For vTable_Column = 1 To pshape.Table.Columns.Count
                        vCharacter_Index = 1
                        vCharacter_Length = pshape.Table.Cell(vTable_Row, vTable_Column).Shape.TextFrame.TextRange.Length

                        While vCharacter_Index <= vCharacter_Length
                            vFirstCharacter = pshape.Table.Cell(vTable_Row, vTable_Column).Shape.TextFrame.TextRange.Characters(vCharacter_Index, 1)
                            If ifKhmerfont(vFirstCharacter.Font.Name) Then
                                vContainKhmer = True
                                vLength = SLength(pshape.Table.Cell(vTable_Row, vTable_Column).Shape.TextFrame.TextRange, vCharacter_Index)
                                vTextRange = pshape.Table.Cell(vTable_Row, vTable_Column).Shape.TextFrame.TextRange.Characters(vCharacter_Index, vLength)
                                strFSNonUnicode.sentence = vTextRange.Text
                                strFSNonUnicode.fontName = vFirstCharacter.Font.Name
                                strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                                vTextRange.Font.Size = generatesize(vFirstCharacter)
                                vTextRange.Font.Name = generateFontName(strFSNonUnicode.fontName)
                                vTextRange.Text = strFSUnicode.sentence
                                vCharacter_Index = vCharacter_Index + strFSUnicode.sentence.Length - 2
                                vCharacter_Length = pshape.Table.Cell(vTable_Row, vTable_Column).Shape.TextFrame.TextRange.Length
                            End If
                            vCharacter_Index = vCharacter_Index + 1
                            Application.DoEvents()
                            If terminator = True Then
                                Exit Sub
                            End If
                        End While
                        ' To solve Text looks like it has no bottom margin because its line spacing is too large
                        If vContainKhmer Then
                            pshape.Table.Cell(vTable_Row, vTable_Column).Shape.TextFrame.TextRange.ParagraphFormat.SpaceWithin = 1.5
                            ' Reset so that spacing changes only in cells that themselves
                            ' contained Khmer text.
                            vContainKhmer = False
                        End If
                    Next
                Next

            ElseIf pshape.HasDiagram Then
                ' Venn and target diagrams are read through each node's TextShape, and every other
                ' diagram type through the node's Shape; the character scan is the same in both
                ' branches.
                If pshape.Diagram.Type = Microsoft.Office.Core.MsoDiagramType.msoDiagramVenn Or _
                pshape.Diagram.Type = Microsoft.Office.Core.MsoDiagramType.msoDiagramTarget Then
                    For vDiagram_Index = 1 To pshape.Diagram.Nodes.Count
                        vCharacter_Index = 1
                        vCharacter_Length = pshape.Diagram.Nodes(vDiagram_Index).TextShape.TextFrame.TextRange.Length

                        While vCharacter_Index <= vCharacter_Length
                            vFirstCharacter = pshape.Diagram.Nodes(vDiagram_Index).TextShape.TextFrame.TextRange.Characters(vCharacter_Index, 1)
                            If ifKhmerfont(vFirstCharacter.Font.Name) Then
                                vContainKhmer = True
                                vLength = SLength(pshape.Diagram.Nodes(vDiagram_Index).TextShape.TextFrame.TextRange, vCharacter_Index)
                                vTextRange = pshape.Diagram.Nodes(vDiagram_Index).TextShape.TextFrame.TextRange.Characters(vCharacter_Index, vLength)
                                strFSNonUnicode.sentence = vTextRange.Text
                                strFSNonUnicode.fontName = vFirstCharacter.Font.Name
                                strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                                vTextRange.Font.Size = generatesize(vFirstCharacter)
                                vTextRange.Font.Name = generateFontName(strFSNonUnicode.fontName)
                                vTextRange.Text = strFSUnicode.sentence
                                vCharacter_Index = vCharacter_Index + strFSUnicode.sentence.Length - 2
                                vCharacter_Length = pshape.Diagram.Nodes(vDiagram_Index).TextShape.TextFrame.TextRange.Length
                            End If
                            vCharacter_Index = vCharacter_Index + 1
                            Application.DoEvents()
                            If terminator = True Then
                                Exit Sub
                            End If
                        End While
                        ' To solve Text looks like it has no bottom margin because its line spacing is too large
                        If vContainKhmer Then
                            pshape.Diagram.Nodes(vDiagram_Index).TextShape.TextFrame.TextRange.ParagraphFormat.SpaceWithin = 1.5
                            vContainKhmer = False
                        End If
                    Next
                Else
                    For vDiagram_Index = 1 To pshape.Diagram.Nodes.Count
                        vCharacter_Index = 1
                        vCharacter_Length = pshape.Diagram.Nodes(vDiagram_Index).Shape.TextFrame.TextRange.Length

                        While vCharacter_Index <= vCharacter_Length
                            vFirstCharacter = pshape.Diagram.Nodes(vDiagram_Index).Shape.TextFrame.TextRange.Characters(vCharacter_Index, 1)
                            If ifKhmerfont(vFirstCharacter.Font.Name) Then
                                vContainKhmer = True
                                vLength = SLength(pshape.Diagram.Nodes(vDiagram_Index).Shape.TextFrame.TextRange, vCharacter_Index)
                                vTextRange = pshape.Diagram.Nodes(vDiagram_Index).Shape.TextFrame.TextRange.Characters(vCharacter_Index, vLength)
                                strFSNonUnicode.sentence = vTextRange.Text
                                strFSNonUnicode.fontName = vFirstCharacter.Font.Name
                                strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                                vTextRange.Font.Size = generatesize(vFirstCharacter)
                                vTextRange.Font.Name = generateFontName(strFSNonUnicode.fontName)
                                vTextRange.Text = strFSUnicode.sentence
                                vCharacter_Index = vCharacter_Index + strFSUnicode.sentence.Length - 2
                                vCharacter_Length = pshape.Diagram.Nodes(vDiagram_Index).Shape.TextFrame.TextRange.Length
                            End If
                            vCharacter_Index = vCharacter_Index + 1
                            Application.DoEvents()
                            If terminator = True Then
                                Exit Sub
                            End If
                        End While
                        ' To solve Text looks like it has no bottom margin because its line spacing is too large
                        If vContainKhmer Then
                            pshape.Diagram.Nodes(vDiagram_Index).Shape.TextFrame.TextRange.ParagraphFormat.SpaceWithin = 1.5
                            vContainKhmer = False
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            If terminator = True Then
                Exit Sub
            End If
            ' Unless the user has stopped the run, any failure while converting a shape shows this
            ' message and then ends the whole program through End.
            MsgBox("Active presentation is closed or corupted," & vbNewLine & "Please try again.", MsgBoxStyle.Critical, "Power Point Khmer Standardization")
            End
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a font name belongs to a handled legacy Khmer family: names starting with
    ''' Limo, ABC- or Khek, or with ABCTEXT, ABCHEAD or ABCFANC. A stop returns False.
    ''' </summary>
    Public Function ifKhmerfont(ByVal strfontname As String) As Boolean
        If terminator = True Then
            Exit Function
        End If

        Dim found As Boolean = False
        Dim longPrefix As String

        ' A name shorter than four characters makes this Substring throw outside the Try, so the
        ' exception passes to the caller.
        Dim prefix As String = strfontname.Substring(0, 4)
        If prefix = "Limo" OrElse prefix = "ABC-" OrElse prefix = "Khek" Then
            found = True
        End If
        Try
            ' Any name shorter than seven characters throws here and yields False, even when the
            ' four-letter test already matched, so a six-letter name starting with Khek is not
            ' treated as Khmer.
            longPrefix = strfontname.Substring(0, 7)
            If longPrefix = "ABCTEXT" OrElse longPrefix = "ABCHEAD" OrElse longPrefix = "ABCFANC" Then
                found = True
            End If

        Catch ee As Exception
            Return False
        End Try

        Return found


    End Function


End Module
