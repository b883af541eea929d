' Converts text in the open Publisher document from legacy Khmer fonts (names starting Limo, ABC-
' or Khek) to Unicode text set in Khmer Mool or Khmer Kep. Convert first walks the master pages'
' headers and footers, then every shape on every page, passing groups to ConvertRecursive and
' other shapes to ConvertInShape. Each text holder is scanned character by character: SLength
' measures a run of uniform legacy formatting, ConversionController.toUnicode converts its text,
' and generateFontSize and generateFontName supply the new size and font. All steps share module
' state: myPublisher and myDocument must be set before any call, the FormatString objects carry
' each run in and out of the converter, and the Terminate flag, polled after DoEvents calls, stops
' the work at its next check.
Option Explicit On 
Imports System
Imports Microsoft.Office.Interop

Module Component
    ''' <summary>
    ''' Both Publisher references are read directly by every routine here, so they must point at a
    ''' running application and its open document before Convert, GetIndexOf or ExistsDocument is
    ''' called.
    ''' </summary>
    Public myPublisher As Microsoft.Office.Interop.Publisher.Application
    Public myDocument As Microsoft.Office.Interop.Publisher.Document
    Public hasActiveApplication As Boolean
    Public hasActiveDocument As Boolean
    ''' <summary>
    ''' Only read in the code shown; once it is True, each routine returns at its next check, and
    ''' DoEvents calls give the UI a chance to set it mid-run.
    ''' </summary>
    Public Terminate As Boolean = False
    Public Browse_Status As Boolean
    Private tempString As String 'temporary string for shape textrange 
    Public strFSUnicode As ConversionAssembly.FormatString
    ''' <summary>
    ''' One shared input buffer reused for every run, overwritten before each toUnicode call, so
    ''' only one conversion can be in progress at a time.
    ''' </summary>
    Public strFSNonUnicode As New ConversionAssembly.FormatString("", "")
    Public ConvertToUnicode As New ConversionAssembly.ConversionController()

    ''' <summary>
    ''' Returns the 1-based position of the open document whose FullName equals pDocName exactly, or
    ''' 0 when none matches; 0 works as "not found" because Publisher's Documents collection starts
    ''' at 1.
    ''' </summary>
    Public Function GetIndexOf(ByVal pDocName As String) As Integer
        Dim i As Integer
        For i = 1 To myPublisher.Documents.Count
            If pDocName = myPublisher.Documents.Item(i).FullName Then
                Return i
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Same full-name test as GetIndexOf, reduced to a yes/no answer.
    ''' </summary>
    Public Function ExistsDocument(ByVal pDocName As String) As Boolean
        Dim i As Integer
        For i = 1 To myPublisher.Documents.Count
            If pDocName = myPublisher.Documents.Item(i).FullName Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub Convert(ByRef pForm As Automation)
        If Terminate Then Exit Sub
        Dim iLoop, iCount As Integer
        Dim iTextRange As Publisher.TextRange
        Dim iCountPage As Integer, iSLength As Integer
        Dim iMP As Publisher.MasterPages, iPage As Publisher.Page
        Dim iIndexPage As Integer
        Dim iIndexShape As Long

        ' With 4 pages this yields 1000 / 4 = 250 per page; with 3 pages 333.33 is rounded into
        ' the Long as 333.
        Dim iIncrement As Long = 0
        iIncrement += myDocument.Pages.Count
        iIncrement = 1000 / iIncrement
        Try

            iMP = myDocument.MasterPages
            For iCountPage = 1 To iMP.Count
                iPage = iMP.Item(iCountPage)
                Try
                    ' A header whose whole range reports its font name as Nothing is scanned as
                    ' well, so the per-character test below decides what gets converted.
                    If ifKhmerfont(iPage.Header.TextRange.Font.Name) Or IsNothing(iPage.Header.TextRange.Font.Name) Then
                        iLoop = 1
                        iCount = iPage.Header.TextRange.Length
                        ' When a run is converted, the text and its length change, so the scan
                        ' restarts from 1 with the new length; converted text now carries a
                        ' Unicode font and no longer matches ifKhmerfont, so each run is converted
                        ' once.
                        While iLoop < iCount
                            If ifKhmerfont(iPage.Header.TextRange.Characters(iLoop, 1).Font.Name) Or iPage.Header.TextRange.Characters(iLoop, 1).Text = vbCrLf Then
                                iSLength = SLength(iPage.Header.TextRange, iLoop)
                                iTextRange = iPage.Header.TextRange.Characters(iLoop, iSLength)
                                strFSNonUnicode.sentence = iTextRange.Text
                                strFSNonUnicode.fontName = iTextRange.Font.Name
                                strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                                ' The size is set before the font is renamed because
                                ' generateFontSize picks its scale from the legacy font name of
                                ' the run's first character.
                                iTextRange.Font.Size = generateFontSize(iTextRange)
                                iTextRange.Font.SizeBi = iTextRange.Font.Size
                                iTextRange.Font.Name = generateFontName(iTextRange.Font.Name)
                                iTextRange.Text = strFSUnicode.sentence
                                iLoop = 1
                                iCount = iPage.Header.TextRange.Length
                            End If
                            iLoop += 1
                        End While

                    End If
                Catch ex As Exception
                End Try

                Try
                    ' Footer text goes through the same scan-convert-restart steps as the header
                    ' above.
                    If ifKhmerfont(iPage.Footer.TextRange.Font.Name) Or IsNothing(iPage.Footer.TextRange.Font.Name) Then
                        iLoop = 1
                        iCount = iPage.Footer.TextRange.Length
                        While iLoop < iCount
                            If ifKhmerfont(iPage.Footer.TextRange.Characters(iLoop, 1).Font.Name) Or iPage.Footer.TextRange.Characters(iLoop, 1).Text = vbCrLf Then
                                iSLength = SLength(iPage.Footer.TextRange, iLoop)
                                iTextRange = iPage.Footer.TextRange.Characters(iLoop, iSLength)
                                strFSNonUnicode.sentence = iTextRange.Text
                                strFSNonUnicode.fontName = iTextRange.Font.Name
                                strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                                iTextRange.Font.Size = generateFontSize(iTextRange)
                                iTextRange.Font.SizeBi = iTextRange.Font.Size
                                iTextRange.Font.Name = generateFontName(iTextRange.Font.Name)
                                iTextRange.Text = strFSUnicode.sentence
                                iLoop = 1
                                iCount = iPage.Footer.TextRange.Length
                            End If
                            iLoop += 1
                        End While

                    End If
                Catch ex As Exception
                End Try

            Next

            For iIndexPage = 1 To myDocument.Pages.Count
                iPage = myDocument.Pages.Item(iIndexPage)

                ' Groups are handed to ConvertRecursive so shapes nested inside them are reached;
                ' all other shapes go straight to ConvertInShape.
                For iIndexShape = 1 To iPage.Shapes.Count
                    If iPage.Shapes.Item(iIndexShape).Type = Publisher.PbShapeType.pbGroup Then
                        ConvertRecursive(iPage.Shapes.Item(iIndexShape).GroupItems)
                    Else
                        ConvertInShape(iPage.Shapes.Item(iIndexShape))
                    End If
                    ' Letting the message loop run after each shape keeps the form responsive and
                    ' lets a stop request set Terminate, which is checked immediately afterwards.
                    System.Windows.Forms.Application.DoEvents()
                    If Terminate Then Exit Sub
                Next

            Next
            ' Filling the bar to 1000 marks completion, matching the 1000-unit scale used when the
            ' per-page step is computed.
            pForm.PBar.Value = 1000
            MsgBox("Conversion completed.", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "Pubisher Khmer standardization")

            myPublisher.ScreenUpdating = True

        Catch ex As Exception
            ' On failure the error is shown, the paths are cleared and the button is reset, so the
            ' user must choose the file again.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Pubisher Khmer standardization")
            pForm.txtBrowse.Text = ""
            pForm.txtSaveAs.Text = ""
            pForm.btnConvert.Text = "Convert to Unicode"
        End Try

    End Sub

    ''' <summary>
    ''' parGroup is late-bound; a nested group is walked through its GroupItems, so groups at any
    ''' depth are recursed.
    ''' </summary>
    Public Sub ConvertRecursive(ByRef parGroup As Object)
        Dim zIndex As Integer
        Dim iShape As Publisher.Shape
        Dim iGroupItems As Object
        If Terminate Then Exit Sub

        ' GroupItems is indexed from 1 like other Publisher collections; a group inside a group is
        ' entered through its own GroupItems before the loop moves on.
        For zIndex = 1 To parGroup.Count
            If parGroup.Item(zIndex).Type = Publisher.PbShapeType.pbGroup Then
                iGroupItems = parGroup.Item(zIndex).GroupItems
                ConvertRecursive(iGroupItems)
            Else
                ' Assigning the late-bound item to a typed Shape variable lets ConvertInShape
                ' receive it with its declared parameter type.
                iShape = parGroup.Item(zIndex)
                ConvertInShape(iShape)
            End If
        Next
    End Sub

    Public Sub ConvertInShape(ByRef parShape As Publisher.Shape)
        If Terminate Then Exit Sub
        Dim iLoop, iCount, iLoopCell As Integer
        Dim iTextRange As Publisher.TextRange
        Dim iSLength As Integer

        Dim strFontName As String

        Dim iCell As Publisher.Cell
        Dim iCountCell As Integer

        Try

            ' WordArt text effects hold one font for their whole text, so the text is converted in
            ' a single step without run scanning or size scaling.
            If parShape.Type = Publisher.PbShapeType.pbTextEffect Then
                If ifKhmerfont(parShape.TextEffect.FontName) Then
                    strFSNonUnicode.sentence = parShape.TextEffect.Text
                    strFSNonUnicode.fontName = parShape.TextEffect.FontName
                    strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                    ' The new font name is derived from the saved legacy name in strFSNonUnicode,
                    ' since the effect's font is being replaced in this step.
                    parShape.TextEffect.FontName = generateFontName(strFSNonUnicode.fontName)
                    parShape.TextEffect.Text = strFSUnicode.sentence
                End If

            ElseIf parShape.Type = Publisher.PbShapeType.pbEmbeddedOLEObject Then

            ElseIf parShape.HasTextFrame Then

                iLoop = 1
                iCount = parShape.TextFrame.TextRange.Length
                While iLoop < iCount
                    ' A character starts a run when its font is a legacy Khmer font or it is a
                    ' line break, which SLength then measures as a run of length 1.
                    If ifKhmerfont(parShape.TextFrame.TextRange.Characters(iLoop, 1).Font.Name) Or parShape.TextFrame.TextRange.Characters(iLoop, 1).Text = vbCrLf Then
                        iSLength = SLength(parShape.TextFrame.TextRange, iLoop)
                        iTextRange = parShape.TextFrame.TextRange.Characters(iLoop, iSLength)
                        strFSNonUnicode.sentence = iTextRange.Text
                        strFSNonUnicode.fontName = iTextRange.Font.Name
                        strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                        iTextRange.Font.Size = generateFontSize(iTextRange)
                        iTextRange.Font.SizeBi = iTextRange.Font.Size
                        strFontName = generateFontName(iTextRange.Font.Name)
                        iTextRange.Font.Name = strFontName
                        ' The Unicode font name is applied again after the text replacement so
                        ' that the inserted text ends up in the new font as well.
                        iTextRange.Text = strFSUnicode.sentence
                        iTextRange.Font.Name = strFontName
                        iLoop = 1
                        iCount = parShape.TextFrame.TextRange.Length
                    End If
                    iLoop += 1
                End While

            ElseIf parShape.HasTable Then
                ' Every cell of a table is scanned on its own, using the same restart-from-1 loop
                ' as a text frame.
                For iLoopCell = 1 To parShape.Table.Cells.Count
                    iCell = parShape.Table.Cells.Item(iLoopCell)
                    iLoop = 1
                    iCount = iCell.TextRange.Length
                    While iLoop < iCount
                        If ifKhmerfont(iCell.TextRange.Characters(iLoop, 1).Font.Name) Or iCell.TextRange.Characters(iLoop, 1).Text = vbCrLf Then
                            iSLength = SLength(iCell.TextRange, iLoop)
                            iTextRange = iCell.TextRange.Characters(iLoop, iSLength)
                            strFSNonUnicode.sentence = iTextRange.Text
                            strFSNonUnicode.fontName = iTextRange.Font.Name
                            strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                            ' The scale follows the font of this run's first character.
                            iTextRange.Font.Size = generateFontSize(iTextRange)
                            iTextRange.Font.SizeBi = iTextRange.Font.Size
                            strFontName = generateFontName(iTextRange.Font.Name)
                            iTextRange.Font.Name = strFontName
                            iTextRange.Text = strFSUnicode.sentence
                            iTextRange.Font.Name = strFontName
                            iLoop = 1
                            iCount = iCell.TextRange.Length
                        End If
                        iLoop += 1
                    End While
                    ' Releasing the cell reference before moving to the next cell.
                    iCell = Nothing
                Next
            End If

        Catch ex As Exception
            ' After this message, End stops the whole application, so no later shape or page is
            ' processed; when a stop was already requested the error is ignored quietly.
            If Not Terminate Then
                MsgBox("Active document is closed or corupted," & vbCrLf & "Please try again.", MsgBoxStyle.Critical, "Publisher Khmer standardization")
                End
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Returns the length of the run from parIndexFrom that keeps the same legacy font, so that
    ''' its font name can be read, colour, bold, italic and underline, stopping at a line break or
    ''' tab.
    ''' </summary>
    Public Function SLength(ByVal parText As Publisher.TextRange, ByVal parIndexFrom As Integer) As Integer
        If Terminate Then Exit Function
        ' Return 1 when first character in Microsoft Publisher is symbole smaller than space
        If parText.Characters(parIndexFrom, 1).Text = vbCrLf Or parText.Characters(parIndexFrom, 1).Text = vbTab Then Return 1
        Dim iCharacter As Publisher.TextRange 'this is character need to compare
        Dim iLoop, iFontColor As Integer  'iloop: looping to call each text a character in TextRange
        Dim arrFontFormat(3) As Microsoft.Office.Core.MsoTriState 'store the font format to keep the text while is converting
        iCharacter = parText.Characters(parIndexFrom, 1)
        ' The starting character's colour, bold, italic and underline are recorded so that the run
        ' ends at the first character whose formatting differs.
        iFontColor = iCharacter.Font.Color.RGB
        arrFontFormat(0) = iCharacter.Font.Bold
        arrFontFormat(1) = iCharacter.Font.Italic
        arrFontFormat(2) = iCharacter.Font.Underline

        iLoop = parIndexFrom
        ' A run starting at the last character is one character long.
        If iLoop = parText.Length Then Return 1

        iCharacter = parText.Characters(iLoop, 1)

        Dim strFont, strTemp As String

        ' Only the three legacy font families are measured character by character; any other font
        ' falls through to the final Return and covers the rest of the range.
        Select Case Left(iCharacter.Font.Name, 4)
            Case "Limo"   'Limon font scope
                strFont = iCharacter.Font.Name
                iLoop = iLoop + 1
                While iLoop <= parText.Length 'looping to search any character in the word

                    iCharacter = parText.Characters(iLoop, 1)
                    If iCharacter.Text = vbCrLf Or iCharacter.Text = vbTab Then Return iLoop - parIndexFrom

                    ' The comparison uses the full font name, so a change between two fonts of the
                    ' same family (say from one Limon face to another) ends the run.
                    If strFont <> iCharacter.Font.Name Then
                        Return iLoop - parIndexFrom
                    Else

                        If Left(iCharacter.Font.Name, 5) <> "Limon" Then
                            Return iLoop - parIndexFrom
                        Else

                            If iFontColor <> iCharacter.Font.Color.RGB Or arrFontFormat(0) <> iCharacter.Font.Bold Or arrFontFormat(1) <> iCharacter.Font.Italic Or arrFontFormat(2) <> iCharacter.Font.Underline Then
                                Return iLoop - parIndexFrom
                            Else
                                ' A lone carriage return inside the run is switched to Times New
                                ' Roman and excluded, so a later rescan no longer treats it as
                                ' legacy text.
                                If iCharacter.Text = vbCr Or iCharacter.Text = vbTab Then
                                    parText.Characters(iLoop, 1).Font.Name = "Times New Roman"
                                    Return iLoop - parIndexFrom
                                End If
                            End If

                        End If

                    End If

                    iLoop += 1
                End While


            ' ABC- fonts follow the same rules as the Limon branch, with the family test on the
            ' first four characters.
            Case "ABC-"
                strFont = iCharacter.Font.Name
                iLoop = iLoop + 1
                    While iLoop <= parText.Length 'looping to search any character in the word

                        iCharacter = parText.Characters(iLoop, 1)
                        If iCharacter.Text = vbCrLf Or iCharacter.Text = vbTab Then Return iLoop - parIndexFrom

                        If strFont <> iCharacter.Font.Name Then
                            Return iLoop - parIndexFrom
                        Else

                            If Left(iCharacter.Font.Name, 4) <> "ABC-" Then
                                Return iLoop - parIndexFrom
                            Else

                                If iFontColor <> iCharacter.Font.Color.RGB Or arrFontFormat(0) <> iCharacter.Font.Bold Or arrFontFormat(1) <> iCharacter.Font.Italic Or arrFontFormat(2) <> iCharacter.Font.Underline Then
                                    Return iLoop - parIndexFrom
                                Else
                                    If iCharacter.Text = vbCr Or iCharacter.Text = vbTab Then
                                        parText.Characters(iLoop, 1).Font.Name = "Times New Roman"
                                        Return iLoop - parIndexFrom
                                    End If

                                End If

                            End If

                        End If

                        iLoop += 1
                    End While

                ' Khek fonts follow the same rules again, with the family test on the first four
                ' characters.
                Case "Khek"
                    strFont = iCharacter.Font.Name
                    iLoop = iLoop + 1
                    While iLoop <= parText.Length 'looping to search any character in the word

                        iCharacter = parText.Characters(iLoop, 1)
                        If iCharacter.Text = vbCrLf Or iCharacter.Text = vbTab Then Return iLoop - parIndexFrom

                        If strFont <> iCharacter.Font.Name Then
                            Return iLoop - parIndexFrom
                        Else

                            If Left(iCharacter.Font.Name, 4) <> "Khek" Then
                                Return iLoop - parIndexFrom
                            Else

                                If iFontColor <> iCharacter.Font.Color.RGB Or arrFontFormat(0) <> iCharacter.Font.Bold Or arrFontFormat(1) <> iCharacter.Font.Italic Or arrFontFormat(2) <> iCharacter.Font.Underline Then
                                    Return iLoop - parIndexFrom
                                Else
                                    If iCharacter.Text = vbCr Or iCharacter.Text = vbTab Then
                                        parText.Characters(iLoop, 1).Font.Name = "Times New Roman"
                                        Return iLoop - parIndexFrom
                                    End If

                                End If

                            End If

                        End If

                        iLoop += 1
                    End While


        End Select

        ' Reached when the run continues to the end: starting at 4 in a range of length 10 gives
        ' 10 - 4 + 1 = 7 characters, positions 4 to 10; a break found at position 7 in a loop
        ' above returns 7 - 4 = 3 instead.
        Return parText.Length - parIndexFrom + 1

    End Function

    Public Function generateFontName(ByVal pfontname As String) As String
        ' Handing control to the message loop here gives a pending stop request a chance to take
        ' effect before each font lookup.
        System.Windows.Forms.Application.DoEvents()
        If Terminate Then Exit Function
        Dim prefix, part As String
        ' The name must have at least four characters, or Substring throws; the prefix is
        ' upper-cased, so this test ignores letter case.
        prefix = pfontname.Substring(0, 4).ToUpper
        If prefix = "LIMO" Then
            ' The seventh character selects the style: a name such as "Limon S1" has "S" at index
            ' 6 and maps to Khmer Kep, while "F" or "R" there map to Khmer Mool.
            part = pfontname.Substring(6, 1).ToUpper
            If part = "F" Or part = "R" Then
                Return "Khmer Mool"
            ElseIf part = "S" Then
                Return "Khmer Kep"
            End If
        ElseIf prefix = "ABC-" Then
            ' The four characters after "ABC-" select the style: "ABC-HEAD1" gives "HEAD" and maps
            ' to Khmer Mool, "ABC-TEXT1" gives "TEXT" and maps to Khmer Kep.
            part = pfontname.Substring(4, 4).ToUpper
            If part = "FANC" Or part = "HEAD" Then
                Return "Khmer Mool"
            ElseIf part = "TEXT" Then
                Return "Khmer Kep"
            End If

        ElseIf prefix = "KHEK" Then
            part = pfontname.ToUpper
            ' Khek fonts are matched by their full upper-cased name against the two fixed lists
            ' below.
            Select Case part
                '************************** IF SYTEM IS Khmer Mool FONTS *******************************
                Case "KHEK HUYSAVY", "KHEK MOOL", "KHEK WAT SANGKER"
                    Return "Khmer Mool"
                    '************************* IF SYSTEM IS Khmer Kep FONTS ********************************
                Case "KHEK ANLONGVILL", "KHEK BATTAMBANG", "KHEK RIEL", "KHEK SAMBOT", "KHEK SAMRETH", "KHEK SANGKER", "KHEK SATTAWAT", "KHEK SOVANNAK", "KHEK VANNSEREY"
                    Return "Khmer Kep"

            End Select
        Else
            ' Names without a legacy prefix are checked for the ABCT, ABCH and ABCF prefixes, and
            ' any other name is returned unchanged.
            If prefix = "ABCT" Then ' TEXT character face
                Return "Khmer Kep"
            ElseIf prefix = "ABCH" Or prefix = "ABCF" Then ' Mool Fond and Head font system
                Return "Khmer Mool"
            End If
            Return pfontname
        End If

    End Function

    Public Function generateFontSize(ByVal parText As Publisher.TextRange) As Single
        If Terminate Then Exit Function
        Dim prefix As String
        ' Only the first character's font decides the scale, so a 24-point Limon run becomes 12
        ' points and a 20-point ABC- run becomes 12 points.
        prefix = Left(parText.Characters(1, 1).Font.Name, 4)
        Select Case prefix
            Case "Limo"
                Return parText.Characters(1, 1).Font.Size * 0.5
            Case "ABC-", "ABCH", "ABCF"
                Return parText.Characters(1, 1).Font.Size * 0.6
            Case "ABCT"
                Return parText.Characters(1, 1).Font.Size * 0.6
            ' Khek text and any other font keep their original size.
            Case "Khek"
                Return parText.Characters(1, 1).Font.Size
            Case Else
                Return parText.Characters(1, 1).Font.Size
        End Select
    End Function

    Public Function ifKhmerfont(ByVal strfontname As String) As Boolean
        System.Windows.Forms.Application.DoEvents()
        If Terminate Then Exit Function
        Dim prefix As String
        ' The prefix test is case-sensitive and Left returns an empty string for Nothing, so a
        ' missing or lower-case name such as "limon" is not treated as a legacy Khmer font.
        prefix = Left(strfontname, 4)
        Select Case prefix
            Case "Limo", "ABC-", "Khek"
                Return True
            Case Else
                Return False

        End Select
    End Function

End Module
