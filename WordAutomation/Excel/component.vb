' Converts legacy Khmer-font text in each worksheet of the active Excel workbook to Unicode,
' changing font name and size to match. ConvertCells runs two passes. ScanAndConvertMixFont first
' converts cells whose characters mix formats, run by run, through convertMixFormat, SLength and
' the GenerateFontName/GenerateSize mappings. convert_excel then walks the 144-entry font table
' built by initial and converts whole cells found by Excel's format search. Both passes hand text
' to Form1.ConvertToUnicode through the shared strFSNonUnicode/strFSUnicode pair and stop early
' once skip is True, and progress is written to Form1's PBar on a 0 to 1000 scale.
Imports Microsoft.Office.Interop
Imports ConversionAssembly

Module component

    ''' <summary>
    ''' Holds the result of the latest toUnicode call; its sentence is what gets written back into
    ''' the sheet.
    ''' </summary>
    Public strFSUnicode As ConversionAssembly.FormatString
    ''' <summary>
    ''' Cancel flag read by the loops and most methods; once True they return at their next check,
    ''' leaving the workbook partly converted.
    ''' </summary>
    Public skip As Boolean
    ''' <summary>
    ''' Shared input buffer whose sentence and fontName are overwritten before each conversion call,
    ''' so two conversions must not run at the same time.
    ''' </summary>
    Public strFSNonUnicode As New ConversionAssembly.FormatString("", "")
    ''' <summary>
    ''' Parallel tables filled by initial: entry k pairs legacy font FN(k) with replacement ChFN(k)
    ''' and size factor Newsize(k); the upper bound 143 gives 144 entries.
    ''' </summary>
    Dim FN(143) As String, ChFN(143) As String, Newsize(143) As Double

    ''' <summary>
    ''' Converts one cell run by run: at each character in a legacy Khmer font it takes the run
    ''' SLength finds, converts that text and rewrites size, font and text in place. On Error Resume
    ''' Next makes a failing COM call continue with the next statement instead of stopping the cell.
    ''' </summary>
    Private Sub convertMixFormat(ByRef parRange As Excel.Range)
        'get that string except specify font file

        Dim i As Integer, j As Integer, z As Integer
        On Error Resume Next
        i = 1
        j = parRange.Characters.Count
        While i <= j
            ' DoEvents lets the form handle pending events between characters, so skip can change
            ' while a cell is being processed.
            System.Windows.Forms.Application.DoEvents()
            If skip Then Exit Sub
            ' Characters outside the three legacy families are stepped over one at a time.
            If ifKhmerFont(parRange.Characters(i, 1).Font.Name) Then
                z = SLength(parRange, i)
                ' The run's text and legacy font name go into the shared buffer, and toUnicode
                ' returns the converted sentence in strFSUnicode.
                strFSNonUnicode.sentence = parRange.Characters(i, z).Text
                strFSNonUnicode.fontName = parRange.Characters(i, z).Font.Name
                strFSUnicode = Form1.ConvertToUnicode.toUnicode(strFSNonUnicode)
                ' Size must be set before the name: GenerateSize keys on the legacy prefix, so
                ' once the name is Khmer Mool or Khmer Kep it would return the size unchanged. A
                ' 20-point Limon run becomes 10 points.
                parRange.Characters(i, z).Font.Size = GenerateSize(parRange.Characters(i, z).Font.Name, parRange.Characters(i, z).Font.Size)
                parRange.Characters(i, z).Font.Name = GenerateFontName(parRange.Characters(i, z).Font.Name)
                ' The Unicode sentence need not be as long as the legacy run, so this can change
                ' the cell's length.
                parRange.Characters(i, z).Text = strFSUnicode.sentence
                ' Puts i on the last character of the new text so the i + 1 below lands just after
                ' it. For example, a 4-character run at i = 3 that becomes 6 characters gives i =
                ' 8, then 9. j is re-read because the cell length may have changed.
                i = i + strFSUnicode.sentence.Length - 1
                j = parRange.Characters.Count
            End If
            i = i + 1
        End While

    End Sub

    ''' <summary>
    ''' Compares each character from parIndexFrom + 1 to the cell's last against the one at
    ''' parIndexFrom on mapped font name, colour, bold, italic, underline, superscript and
    ''' subscript. Legacy fonts that map to the same Unicode font count as one.
    ''' </summary>
    Private Function ifSingleFormat(ByVal parRange As Excel.Range, Optional ByVal parIndexFrom As Integer = 1) As Boolean
        Dim i As Integer, j As Integer, ft As String, clr As Double
        Dim fontStyle(5) As Microsoft.Office.Core.MsoTriState
        On Error Resume Next

        i = parIndexFrom
        j = parRange.Characters.Count
        With parRange.Characters(i, 1)
            ft = GenerateFontName(.Font.Name)
            clr = .Font.Color
            fontStyle(0) = .Font.Bold
            fontStyle(1) = .Font.Italic
            fontStyle(2) = .Font.Underline
            fontStyle(3) = .Font.Superscript
            fontStyle(4) = .Font.Subscript
            i = i + 1

            ' A one-character cell never enters this loop and counts as single-format.
            While i <= j
                System.Windows.Forms.Application.DoEvents()
                ' Exiting here returns the default False, so a cancelled check treats the cell as
                ' mixed.
                If skip Then Exit Function
                With parRange.Characters(i, 1)
                    If (GenerateFontName(.Font.Name) <> ft) Or _
                         (clr <> .Font.Color) Or _
                         (fontStyle(0) <> .Font.Bold) Or _
                         (fontStyle(1) <> .Font.Italic) Or _
                         (fontStyle(2) <> .Font.Underline) Or _
                         (fontStyle(3) <> .Font.Superscript) Or _
                         (fontStyle(4) <> .Font.Subscript) Then
                        Return False
                    End If
                End With
                i = i + 1
            End While
        End With

        Return True
    End Function

    ''' <summary>
    ''' Maps a legacy font name to Khmer Mool or Khmer Kep by its prefix plus one style letter or
    ''' word; names outside the three prefixes come back unchanged. A Limo, ABC- or Khek name whose
    ''' style part matches no case falls through and returns Nothing, as do a skip exit and a caught
    ''' exception.
    ''' </summary>
    Public Function GenerateFontName(ByVal parFontName As String) As String
        Dim prefix As String
        Dim part As String
        System.Windows.Forms.Application.DoEvents()
        If skip Then Exit Function
        Try


            ' Left returns the whole string when it is shorter than four characters, so short
            ' names reach the Else branch and are returned as they are.
            prefix = Microsoft.VisualBasic.Left(parFontName, 4)
            If prefix = "Limo" Then
                'check R or F or S
                part = parFontName.Substring(6, 1)
                If part = "R" Or part = "F" Then
                    Return "Khmer Mool"
                ElseIf part = "S" Then
                    Return "Khmer Kep"
                End If
            ElseIf prefix = "ABC-" Then
                ' Takes the four characters after the hyphen: "ABC-TEXT-05A" gives TEXT. Names
                ' such as ABCFANCYFIVE have no hyphen, so they miss this branch and are returned
                ' unchanged.
                part = parFontName.Substring(4, 4)
                If part = "FANC" Or part = "HEAD" Then
                    Return "Khmer Mool"
                ElseIf part = "TEXT" Then
                    Return "Khmer Kep"
                End If
                'ABC
            ElseIf prefix = "Khek" Then
                ' Khek names are matched as whole strings; the Mool and Kep lists agree with the
                ' Khek rows of the table in initial.
                If parFontName = "Khek Huysavy" Or parFontName = "Khek Mool" Or parFontName = "Khek Wat Sangker" Then
                    Return "Khmer Mool"
                ElseIf parFontName = "Khek Anlongvill" Or parFontName = "Khek Battambang" Or parFontName = "Khek Riel" Or parFontName = "Khek Sambot" Or parFontName = "Khek Samreth" Or parFontName = "Khek Sangker" Or parFontName = "Khek Sattawat" Or parFontName = "Khek Sovannak" Or parFontName = "Khek Vannserey" Then
                    Return "Khmer Kep"
                End If
            Else
                Return parFontName
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Scales a legacy run's size with the same factors as the table in initial, 0.5 for Limo and
    ''' 0.6 for ABC-, with an 8-point floor; other names keep their size. For example, Limon at 12
    ''' gives 6, raised to 8, and ABC- at 20 gives 12.
    ''' </summary>
    Public Function GenerateSize(ByVal parFontName As String, ByVal parSize As Double) As Double
        Dim prefix As String
        System.Windows.Forms.Application.DoEvents()
        If skip Then Exit Function
        Try
            ' Unlike Left, Substring throws for names shorter than four characters; the Catch then
            ' lets the function end with 0. convertMixFormat passes only names that passed
            ' ifKhmerFont, and those are at least four characters long.
            prefix = parFontName.Substring(0, 4)
            If prefix = "Limo" Then
                If (parSize * 0.5) < 8 Then
                    Return 8
                Else
                    Return (parSize * 0.5)
                End If

            ElseIf prefix = "ABC-" Then
                If (parSize * 0.6) < 8 Then
                    Return 8
                Else
                    Return (parSize * 0.6)
                End If

            Else
                Return (parSize)
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns how many characters, starting at parIndexFrom, share the starting character's font
    ''' name, colour, bold, italic and underline; this is the run convertMixFormat converts in one
    ''' call. For example, with characters 3 to 6 in Limon F1 and character 7 in Arial, a start at 3
    ''' stops at i = 7 and returns 4.
    ''' </summary>
    Public Function SLength(ByVal parText As Excel.Range, ByVal parIndexFrom As Integer) As Integer
        Dim i As Integer, iFontColor As Integer, strFont As String
        Dim fontStyle(5) As Microsoft.Office.Core.MsoTriState
        If skip Then Exit Function
        Try
            ' Only colour, bold, italic and underline are captured, so a change in superscript or
            ' subscript, which ifSingleFormat does compare, does not split a run.
            With parText.Characters(parIndexFrom, 1)
                iFontColor = .Font.Color
                fontStyle(0) = parText.Characters(parIndexFrom, 1).Font.Bold
                fontStyle(1) = parText.Characters(parIndexFrom, 1).Font.Italic
                fontStyle(2) = parText.Characters(parIndexFrom, 1).Font.Underline

                i = parIndexFrom
                ' The last character is a run of one by itself.
                If (i = parText.Characters.Count) Then Return 1


                Dim iCharacter As Excel.Characters
                iCharacter = parText.Characters(i, 1)   'change font name if first character is limon
                ' A start character outside the three families, or a scan that reaches the end of
                ' the cell, falls through to the count to the end of the cell below.
                Select Case Microsoft.VisualBasic.Left(iCharacter.Font.Name, 4)
                    Case "Limo"
                        ' An exception inside this scan is swallowed, and the run is then taken to
                        ' reach the end of the cell.
                        Try
                            strFont = iCharacter.Font.Name
                            i = i + 1
                            While i <= parText.Characters.Count
                                System.Windows.Forms.Application.DoEvents()
                                If skip Then Exit Function
                                iCharacter = parText.Characters(i, 1)
                                ' Source names are compared, so a run keeps one legacy font and its
                                ' font name can be read: "Limon F1" and "Limon R2" make two runs.
                                If strFont <> iCharacter.Font.Name Then Return i - parIndexFrom
                                If (iFontColor <> iCharacter.Font.Color) Or _
                                   (fontStyle(0) <> iCharacter.Font.Bold) Or _
                                   (fontStyle(1) <> iCharacter.Font.Italic) Or _
                                   (fontStyle(2) <> iCharacter.Font.Underline) Then Return i - parIndexFrom
                                If Not (Microsoft.VisualBasic.Left(iCharacter.Font.Name, 5) = "Limon") Then Return i - parIndexFrom
                                i = i + 1
                            End While

                        Catch ex As Exception

                        End Try
                    Case "ABC-"
                        Try
                            strFont = iCharacter.Font.Name
                            i = i + 1
                            While i <= parText.Characters.Count
                                System.Windows.Forms.Application.DoEvents()
                                If skip Then Exit Function
                                iCharacter = parText.Characters(i, 1)
                                If strFont <> iCharacter.Font.Name Then Return i - parIndexFrom
                                If (iFontColor <> iCharacter.Font.Color) Or _
                                    (fontStyle(0) <> iCharacter.Font.Bold) Or _
                                    (fontStyle(1) <> iCharacter.Font.Italic) Or _
                                    (fontStyle(2) <> iCharacter.Font.Underline) Then Return i - parIndexFrom
                                If Not (Microsoft.VisualBasic.Left(iCharacter.Font.Name, 4) = "ABC-") Then Return i - parIndexFrom
                                i = i + 1
                            End While

                        Catch ex As Exception

                        End Try
                    Case "Khek"
                        Try
                            strFont = iCharacter.Font.Name
                            i = i + 1
                            While i <= parText.Characters.Count
                                System.Windows.Forms.Application.DoEvents()
                                If skip Then Exit Function
                                iCharacter = parText.Characters(i, 1)
                                If strFont <> iCharacter.Font.Name Then Return i - parIndexFrom
                                If (iFontColor <> iCharacter.Font.Color) Or _
                                    (fontStyle(0) <> iCharacter.Font.Bold) Or _
                                    (fontStyle(1) <> iCharacter.Font.Italic) Or _
                                    (fontStyle(2) <> iCharacter.Font.Underline) Then Return i - parIndexFrom
                                If Not (Microsoft.VisualBasic.Left(iCharacter.Font.Name, 4) = "Khek") Then Return i - parIndexFrom
                                i = i + 1
                            End While

                        Catch ex As Exception

                        End Try
                End Select

            End With
            ' Counts from the start index to the end of the cell: 10 characters from index 4 give
            ' 7.
            Return (parText.Characters.Count - parIndexFrom + 1)
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' True when the name starts with Limo, Khek or ABC-. Table names without the hyphen, such as
    ''' ABCTEXTONE, return False, so the mixed-format pass steps over them and only convert_excel
    ''' handles them.
    ''' </summary>
    Public Function ifKhmerFont(ByVal parFontName As String) As Boolean
        Dim prefix As String
        Try
            prefix = Microsoft.VisualBasic.Left(parFontName, 4)
            If prefix = "Limo" OrElse prefix = "Khek" OrElse prefix = "ABC-" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' First pass: visits each cell in the used range of each worksheet and sends to
    ''' convertMixFormat those whose characters are not uniformly formatted. Single-format cells are
    ''' left for convert_excel.
    ''' </summary>
    Private Sub ScanAndConvertMixFont(ByRef myxlApp As Excel.Application, ByRef frmMe As Form1)
        Dim i As Integer, j As Integer
        Dim mySheet As Excel.Worksheet
        Dim cell As Excel.Range
        On Error Resume Next

        Dim dtmStart As DateTime = DateTime.Now()
        Dim cellCount As Long 'cell check
        cellCount = 0
        ' Counts every used cell first so that each cell can add an equal share of the 600-point
        ' progress band.
        For Each mySheet In myxlApp.ActiveWorkbook.Worksheets
            cellCount += mySheet.UsedRange.Cells.Count
        Next
        Dim progress As Double = 0
        For Each mySheet In myxlApp.ActiveWorkbook.Worksheets
            For j = 1 To mySheet.UsedRange.Rows.Count
                For i = 1 To mySheet.UsedRange.Columns.Count
                    System.Windows.Forms.Application.DoEvents()
                    If skip Then Exit Sub

                    cell = mySheet.UsedRange.Item(j, i)
                    ' Excel reports a DBNull font name when a cell mixes fonts, so such non-empty
                    ' cells go straight to run-by-run conversion. A single-font legacy cell is
                    ' converted here only if its colour or style varies inside it.
                    If Not (cell.Text = "") And IsDBNull(cell.Font.Name) Then
                        convertMixFormat(cell)

                    Else
                        If ifKhmerFont(cell.Font.Name) Then
                            If Not ifSingleFormat(cell) Then
                                convertMixFormat(cell)
                            End If
                        End If
                    End If
                    ' Each cell adds 600 / cellCount; with 300 used cells each adds 2, moving the
                    ' bar from 100 toward 700.
                    progress = progress + (600 / cellCount)
                    ' progress \ 1 turns the running total into a whole number for the bar's
                    ' Value.
                    frmMe.PBar.Value = 100 + (progress \ 1) 'fix 600% preset x 6 parts , if decimals then should *10^(..) and WRITE VALUE%10
                Next
            Next
        Next
        ' Setting 700 explicitly ends the pass at the same point however the per-cell shares
        ' rounded.
        frmMe.PBar.Value = 700
    End Sub

    ''' <summary>
    ''' Fills the parallel font tables that ConvertCells walks in index order: 20 Limon fonts at
    ''' factor 0.5, 112 ABC fonts at 0.6 and 12 Khek fonts at 1, each mapped to Khmer Mool or Khmer
    ''' Kep. Returns early on skip and leaves the tables untouched.
    ''' </summary>
    Private Sub initial()
        System.Windows.Forms.Application.DoEvents()
        If skip Then Exit Sub
        FN(0) = "Limon F1": ChFN(0) = "Khmer Mool" : Newsize(0) = 0.5 'FOLIA
        FN(1) = "Limon F2": ChFN(1) = "Khmer Mool" : Newsize(1) = 0.5 'FOLIA
        FN(2) = "Limon F3": ChFN(2) = "Khmer Mool" : Newsize(2) = 0.5 'FOLIA
        FN(3) = "Limon F4": ChFN(3) = "Khmer Mool" : Newsize(3) = 0.5 'FOLIA
        FN(4) = "Limon F5": ChFN(4) = "Khmer Mool" : Newsize(4) = 0.5 'FOLIA
        FN(5) = "Limon F6": ChFN(5) = "Khmer Mool" : Newsize(5) = 0.5 'FOLIA
        FN(6) = "Limon F7": ChFN(6) = "Khmer Mool" : Newsize(6) = 0.5 'FOLIA
        FN(7) = "Limon F8": ChFN(7) = "Khmer Mool" : Newsize(7) = 0.5 'FOLIA
        FN(8) = "Limon R1": ChFN(8) = "Khmer Mool" : Newsize(8) = 0.5 'FOLIA
        FN(9) = "Limon R2": ChFN(9) = "Khmer Mool" : Newsize(9) = 0.5 'FOLIA
        FN(10) = "Limon R3": ChFN(10) = "Khmer Mool" : Newsize(10) = 0.5 'FOLIA
        FN(11) = "Limon R4": ChFN(11) = "Khmer Mool" : Newsize(11) = 0.5 'FOLIA
        FN(12) = "Limon R5": ChFN(12) = "Khmer Mool" : Newsize(12) = 0.5 'FOLIA
        FN(13) = "Limon S1": ChFN(13) = "Khmer Kep" : Newsize(13) = 0.5 'FOLIA
        FN(14) = "Limon S2": ChFN(14) = "Khmer Kep" : Newsize(14) = 0.5 'FOLIA
        FN(15) = "Limon S3": ChFN(15) = "Khmer Kep" : Newsize(15) = 0.5 'FOLIA
        FN(16) = "Limon S4": ChFN(16) = "Khmer Kep" : Newsize(16) = 0.5 'FOLIA
        FN(17) = "Limon S5": ChFN(17) = "Khmer Kep" : Newsize(17) = 0.5 'FOLIA
        FN(18) = "Limon S6": ChFN(18) = "Khmer Kep" : Newsize(18) = 0.5 'FOLIA
        FN(19) = "Limon S7": ChFN(19) = "Khmer Kep" : Newsize(19) = 0.5 'FOLIA
        FN(20) = "ABC-FANCY-01A": ChFN(20) = "Khmer Mool" : Newsize(20) = 0.6
        FN(21) = "ABC-FANCY-02A": ChFN(21) = "Khmer Mool" : Newsize(21) = 0.6
        FN(22) = "ABC-FANCY-03A": ChFN(22) = "Khmer Mool" : Newsize(22) = 0.6
        FN(23) = "ABC-FANCY-04A": ChFN(23) = "Khmer Mool" : Newsize(23) = 0.6
        FN(24) = "ABC-FANCY-05A": ChFN(24) = "Khmer Mool" : Newsize(24) = 0.6
        FN(25) = "ABC-FANCY-06A": ChFN(25) = "Khmer Mool" : Newsize(25) = 0.6
        FN(26) = "ABC-FANCY-07A": ChFN(26) = "Khmer Mool" : Newsize(26) = 0.6
        FN(27) = "ABC-FANCY-08A": ChFN(27) = "Khmer Mool" : Newsize(27) = 0.6
        FN(28) = "ABC-FANCY-09A": ChFN(28) = "Khmer Mool" : Newsize(28) = 0.6
        FN(29) = "ABC-FANCY-10A": ChFN(29) = "Khmer Mool" : Newsize(29) = 0.6
        FN(30) = "ABC-HEAD-01A": ChFN(30) = "Khmer Mool" : Newsize(30) = 0.6
        FN(31) = "ABC-HEAD-02A": ChFN(31) = "Khmer Mool" : Newsize(31) = 0.6
        FN(32) = "ABC-HEAD-03A": ChFN(32) = "Khmer Mool" : Newsize(32) = 0.6
        FN(33) = "ABC-HEAD-04A": ChFN(33) = "Khmer Mool" : Newsize(33) = 0.6
        FN(34) = "ABC-HEAD-05A": ChFN(34) = "Khmer Mool" : Newsize(34) = 0.6
        FN(35) = "ABC-HEAD-06A": ChFN(35) = "Khmer Mool" : Newsize(35) = 0.6
        FN(36) = "ABC-HEAD-07A": ChFN(36) = "Khmer Mool" : Newsize(36) = 0.6
        FN(37) = "ABC-HEAD-08A": ChFN(37) = "Khmer Mool" : Newsize(37) = 0.6
        FN(38) = "ABC-TEXT-01A": ChFN(38) = "Khmer Kep" : Newsize(38) = 0.6
        FN(39) = "ABC-TEXT-02A": ChFN(39) = "Khmer Kep" : Newsize(39) = 0.6
        FN(40) = "ABC-TEXT-03A": ChFN(40) = "Khmer Kep" : Newsize(40) = 0.6
        FN(41) = "ABC-TEXT-04A": ChFN(41) = "Khmer Kep" : Newsize(41) = 0.6
        FN(42) = "ABC-TEXT-05A": ChFN(42) = "Khmer Kep" : Newsize(42) = 0.6
        FN(43) = "ABC-TEXT-06A": ChFN(43) = "Khmer Kep" : Newsize(43) = 0.6
        FN(44) = "ABC-TEXT-07A": ChFN(44) = "Khmer Kep" : Newsize(44) = 0.6
        FN(45) = "ABC-TEXT-08A": ChFN(45) = "Khmer Kep" : Newsize(45) = 0.6
        FN(46) = "ABC-TEXT-09A": ChFN(46) = "Khmer Kep" : Newsize(46) = 0.6
        FN(47) = "ABC-TEXT-10A": ChFN(47) = "Khmer Kep" : Newsize(47) = 0.6
        FN(48) = "ABC-TEXT-11A": ChFN(48) = "Khmer Kep" : Newsize(48) = 0.6
        FN(49) = "ABC-TEXT-12A": ChFN(49) = "Khmer Kep" : Newsize(49) = 0.6
        FN(50) = "ABC-TEXT-13A": ChFN(50) = "Khmer Kep" : Newsize(50) = 0.6
        FN(51) = "ABC-TEXT-14A": ChFN(51) = "Khmer Kep" : Newsize(51) = 0.6
        FN(52) = "ABC-TEXT-15A": ChFN(52) = "Khmer Kep" : Newsize(52) = 0.6

        ' Variants without the trailing A follow, and from 73 on also names without hyphens. Those
        ' hyphen-less names are reached only through this table, since GenerateFontName and
        ' ifKhmerFont test for the ABC- prefix.
        FN(53) = "ABC-FANCY-01": ChFN(53) = "Khmer Mool" : Newsize(53) = 0.6
        FN(54) = "ABC-FANCY-02": ChFN(54) = "Khmer Mool" : Newsize(54) = 0.6
        FN(55) = "ABC-FANCY-03": ChFN(55) = "Khmer Mool" : Newsize(55) = 0.6
        FN(56) = "ABC-FANCY-04": ChFN(56) = "Khmer Mool" : Newsize(56) = 0.6
        FN(57) = "ABC-FANCY-05": ChFN(57) = "Khmer Mool" : Newsize(57) = 0.6
        FN(58) = "ABC-FANCY-07": ChFN(58) = "Khmer Mool" : Newsize(58) = 0.6
        FN(59) = "ABC-FANCY-09": ChFN(59) = "Khmer Mool" : Newsize(59) = 0.6
        FN(60) = "ABC-FANCY-1": ChFN(60) = "Khmer Mool" : Newsize(60) = 0.6
        FN(61) = "ABC-FANCY-10": ChFN(61) = "Khmer Mool" : Newsize(61) = 0.6
        FN(62) = "ABC-FANCY-11": ChFN(62) = "Khmer Mool" : Newsize(62) = 0.6
        FN(63) = "ABC-FANCY-12": ChFN(63) = "Khmer Mool" : Newsize(63) = 0.6
        FN(64) = "ABC-FANCY-13": ChFN(64) = "Khmer Mool" : Newsize(64) = 0.6
        FN(65) = "ABC-FANCY-14": ChFN(65) = "Khmer Mool" : Newsize(65) = 0.6
        FN(66) = "ABC-FANCY-2": ChFN(66) = "Khmer Mool" : Newsize(66) = 0.6
        FN(67) = "ABC-FANCY-3": ChFN(67) = "Khmer Mool" : Newsize(67) = 0.6
        FN(68) = "ABC-FANCY-4": ChFN(68) = "Khmer Mool" : Newsize(68) = 0.6
        FN(69) = "ABC-FANCY-5": ChFN(69) = "Khmer Mool" : Newsize(69) = 0.6
        FN(70) = "ABC-FANCY-6": ChFN(70) = "Khmer Mool" : Newsize(70) = 0.6
        FN(71) = "ABC-FANCY-7": ChFN(71) = "Khmer Mool" : Newsize(71) = 0.6
        FN(72) = "ABC-FANCY-9": ChFN(72) = "Khmer Mool" : Newsize(72) = 0.6
        FN(73) = "ABCFANCYFIVE": ChFN(73) = "Khmer Mool" : Newsize(73) = 0.6
        FN(74) = "ABCFANCYFOUR": ChFN(74) = "Khmer Mool" : Newsize(74) = 0.6
        FN(75) = "ABCFANCYONE": ChFN(75) = "Khmer Mool" : Newsize(75) = 0.6
        FN(76) = "ABCFANCYSEVEN": ChFN(76) = "Khmer Mool" : Newsize(76) = 0.6
        FN(77) = "ABCFANCYSIX": ChFN(77) = "Khmer Mool" : Newsize(77) = 0.6
        FN(78) = "ABCFANCYTHREE": ChFN(78) = "Khmer Mool" : Newsize(78) = 0.6
        FN(79) = "ABCFANCYTWO": ChFN(79) = "Khmer Mool" : Newsize(79) = 0.6
        FN(80) = "ABC-HEAD-01": ChFN(80) = "Khmer Mool" : Newsize(80) = 0.6
        FN(81) = "ABC-HEAD-02": ChFN(81) = "Khmer Mool" : Newsize(81) = 0.6
        FN(82) = "ABC-HEAD-03": ChFN(82) = "Khmer Mool" : Newsize(82) = 0.6
        FN(83) = "ABC-HEAD-04": ChFN(83) = "Khmer Mool" : Newsize(83) = 0.6
        FN(84) = "ABC-HEAD-05": ChFN(84) = "Khmer Mool" : Newsize(84) = 0.6
        FN(85) = "ABC-HEAD-06": ChFN(85) = "Khmer Mool" : Newsize(85) = 0.6
        FN(86) = "ABC-HEAD-07": ChFN(86) = "Khmer Mool" : Newsize(86) = 0.6
        FN(87) = "ABC-HEAD-08": ChFN(87) = "Khmer Mool" : Newsize(87) = 0.6
        FN(88) = "ABC-HEAD-1": ChFN(88) = "Khmer Mool" : Newsize(88) = 0.6
        FN(89) = "ABC-HEAD-2": ChFN(89) = "Khmer Mool" : Newsize(89) = 0.6
        FN(90) = "ABC-HEAD-3": ChFN(90) = "Khmer Mool" : Newsize(90) = 0.6
        FN(91) = "ABC-HEAD-5": ChFN(91) = "Khmer Mool" : Newsize(91) = 0.6
        FN(92) = "ABC-HEAD-6": ChFN(92) = "Khmer Mool" : Newsize(92) = 0.6
        FN(93) = "ABCHEADFIVE": ChFN(93) = "Khmer Mool" : Newsize(93) = 0.6
        FN(94) = "ABCHEADFOUR": ChFN(94) = "Khmer Mool" : Newsize(94) = 0.6
        FN(95) = "ABCHEADONE": ChFN(95) = "Khmer Mool" : Newsize(95) = 0.6
        FN(96) = "ABC-HEAD-ONE": ChFN(96) = "Khmer Mool" : Newsize(96) = 0.6
        FN(97) = "ABC-HEAD-SIX": ChFN(97) = "Khmer Mool" : Newsize(97) = 0.6
        FN(98) = "ABCHEADTHREE": ChFN(98) = "Khmer Mool" : Newsize(98) = 0.6
        FN(99) = "ABCHEADTWO": ChFN(99) = "Khmer Mool" : Newsize(99) = 0.6
        FN(100) = "ABC-TEXT-01": ChFN(100) = "Khmer Kep" : Newsize(100) = 0.6
        FN(101) = "ABC-TEXT-02": ChFN(101) = "Khmer Kep" : Newsize(101) = 0.6
        FN(102) = "ABC-TEXT-03": ChFN(102) = "Khmer Kep" : Newsize(102) = 0.6
        FN(103) = "ABC-TEXT-04": ChFN(103) = "Khmer Kep" : Newsize(103) = 0.6
        FN(104) = "ABC-TEXT-05": ChFN(104) = "Khmer Kep" : Newsize(104) = 0.6
        FN(105) = "ABC-TEXT-06": ChFN(105) = "Khmer Kep" : Newsize(105) = 0.6
        FN(106) = "ABC-TEXT-07": ChFN(106) = "Khmer Kep" : Newsize(106) = 0.6
        FN(107) = "ABC-TEXT-08": ChFN(107) = "Khmer Kep" : Newsize(107) = 0.6
        FN(108) = "ABC-TEXT-09": ChFN(108) = "Khmer Kep" : Newsize(108) = 0.6
        FN(109) = "ABC-TEXT-1": ChFN(109) = "Khmer Kep" : Newsize(109) = 0.6
        FN(110) = "ABC-TEXT-10": ChFN(110) = "Khmer Kep" : Newsize(110) = 0.6
        FN(111) = "ABC-TEXT-11": ChFN(111) = "Khmer Kep" : Newsize(111) = 0.6
        FN(112) = "ABC-TEXT-12": ChFN(112) = "Khmer Kep" : Newsize(112) = 0.6
        FN(113) = "ABC-TEXT-13": ChFN(113) = "Khmer Kep" : Newsize(113) = 0.6
        FN(114) = "ABC-TEXT-14": ChFN(114) = "Khmer Kep" : Newsize(114) = 0.6
        FN(115) = "ABC-TEXT-15": ChFN(115) = "Khmer Kep" : Newsize(115) = 0.6
        FN(116) = "ABC-TEXT-16": ChFN(116) = "Khmer Kep" : Newsize(116) = 0.6
        FN(117) = "ABC-TEXT-17": ChFN(117) = "Khmer Kep" : Newsize(117) = 0.6
        FN(118) = "ABC-TEXT-18": ChFN(118) = "Khmer Kep" : Newsize(118) = 0.6
        FN(119) = "ABC-TEXT-19": ChFN(119) = "Khmer Kep" : Newsize(119) = 0.6
        FN(120) = "ABC-TEXT-21": ChFN(120) = "Khmer Kep" : Newsize(120) = 0.6
        FN(121) = "ABC-TEXT-23": ChFN(121) = "Khmer Kep" : Newsize(121) = 0.6
        FN(122) = "ABC-TEXT-24": ChFN(122) = "Khmer Kep" : Newsize(122) = 0.6
        FN(123) = "ABC-TEXT-3": ChFN(123) = "Khmer Kep" : Newsize(123) = 0.6
        FN(124) = "ABCTEXTFIVE": ChFN(124) = "Khmer Kep" : Newsize(124) = 0.6
        FN(125) = "ABCTEXTFOUR": ChFN(125) = "Khmer Kep" : Newsize(125) = 0.6
        FN(126) = "ABCTEXTONE": ChFN(126) = "Khmer Kep" : Newsize(126) = 0.6
        FN(127) = "ABCTEXTSEVEN": ChFN(127) = "Khmer Kep" : Newsize(127) = 0.6
        FN(128) = "ABCTEXTSIX": ChFN(128) = "Khmer Kep" : Newsize(128) = 0.6
        FN(129) = "ABCTEXTTHREE": ChFN(129) = "Khmer Kep" : Newsize(129) = 0.6
        FN(130) = "ABC-TEXT-TWELVE": ChFN(130) = "Khmer Kep" : Newsize(130) = 0.6
        FN(131) = "ABCTEXTTWO": ChFN(131) = "Khmer Kep" : Newsize(131) = 0.6
        'khek font
        FN(132) = "Khek Anlongvill" : ChFN(132) = "Khmer Kep" : Newsize(132) = 1
        FN(133) = "Khek Battambang" : ChFN(133) = "Khmer Kep" : Newsize(133) = 1
        FN(134) = "Khek Huysavy" : ChFN(134) = "Khmer Mool" : Newsize(134) = 1
        FN(135) = "Khek Mool" : ChFN(135) = "Khmer Mool" : Newsize(135) = 1
        FN(136) = "Khek Riel" : ChFN(136) = "Khmer Kep" : Newsize(136) = 1
        FN(137) = "Khek Sambot" : ChFN(137) = "Khmer Kep" : Newsize(137) = 1
        FN(138) = "Khek Samreth" : ChFN(138) = "Khmer Kep" : Newsize(138) = 1
        FN(139) = "Khek Sangker" : ChFN(139) = "Khmer Kep" : Newsize(139) = 1
        FN(140) = "Khek Sattawat" : ChFN(140) = "Khmer Kep" : Newsize(140) = 1
        FN(141) = "Khek Sovannak" : ChFN(141) = "Khmer Kep" : Newsize(141) = 1
        FN(142) = "Khek Vannserey" : ChFN(142) = "Khmer Kep" : Newsize(142) = 1
        FN(143) = "Khek Wat Sangker" : ChFN(143) = "Khmer Mool" : Newsize(143) = 1
    End Sub
    ''' <summary>
    ''' Entry point for the active workbook: builds the tables, runs the mixed-format scan, then
    ''' makes one convert_excel call per table entry. The scan ends the bar at 700, each of the 144
    ''' entries adds 2 (288 in all), and the bar is finally set to 1000.
    ''' </summary>
    Public Sub ConvertCells(ByVal xlapp As Excel.Application, ByRef frmMe As Form1)
        'detect font step
        'scan font step 2
        'auto set new font behind limon 1,2,3,4,5,7,8
        If skip Then Exit Sub
        ' initial must run before the loop below, or each table entry would still be Nothing when
        ' passed to convert_excel.
        initial()
        ' The run-by-run pass goes first, so cells it has rewritten already carry Khmer Mool or
        ' Khmer Kep before the whole-cell search by legacy font begins.
        ScanAndConvertMixFont(xlapp, frmMe)
        Dim i As Integer
        ' An exception escaping convert_excel ends the remaining entries without reporting an
        ' error, and the bar is still set to 1000.
        Try
            For i = 0 To UBound(FN)
                System.Windows.Forms.Application.DoEvents()
                If skip Then Exit Sub
                frmMe.PBar.Increment(2)
                convert_excel(xlapp, FN(i), ChFN(i), Newsize(i))
            Next
        Catch
        End Try
        frmMe.PBar.Value = 1000
    End Sub
    ''' <summary>
    ''' Second pass for one table entry. On each worksheet it uses Excel's Find with a search format
    ''' set to the legacy font to reach cells in that font, then rewrites each found cell's font and
    ''' size and, for non-numeric values, its text as Unicode.
    ''' </summary>
    Private Sub convert_excel(ByVal xlapp As Excel.Application, ByVal fontname As String, ByVal newfont As String, ByVal newsize As Double)
        Dim ws As Excel.Worksheet, a As String, c As Object
        Dim i As Integer
        Dim w As Excel.Workbook
        Dim tmp As String = ""
        w = xlapp.ActiveWorkbook
        For i = 1 To w.Worksheets.Count
            System.Windows.Forms.Application.DoEvents()
            If skip Then Exit For
            ws = w.Worksheets(i)
            ' Find starts after xlapp.ActiveCell, and xlapp.Range(c.Address) below resolves on the
            ' active sheet, so ws must be active for both to refer to this sheet.
            ws.Activate()
            'change font to new one
            xlapp.FindFormat.Font.Name = fontname
            Try ' active range used and cell find
                ws.Range(ws.UsedRange.Address).Activate()
            Catch ex As Exception

            End Try
            Try
                ' Find returns Nothing when no cell on the sheet has the font; the chained
                ' FindNext then throws and the Catch moves on to the next sheet. Otherwise tmp
                ' records the first found address as the loop's stop mark.
                ws.UsedRange.Find(What:="*", After:=xlapp.ActiveCell, LookIn:=Excel.XlFindLookIn.xlFormulas, LookAt:=Excel.XlLookAt.xlWhole, SearchOrder:=Excel.XlSearchOrder.xlByColumns, SearchDirection:=Excel.XlSearchDirection.xlNext, MatchCase:=False, SearchFormat:=True).FindNext.Activate()
                tmp = xlapp.ActiveCell.Address
                c = xlapp.ActiveCell
                Do

                    System.Windows.Forms.Application.DoEvents()
                    If skip Then Exit Sub
                    If Not IsDBNull(ws.Range(c.Address).Font.Name) Then
                        ' Numeric values keep their content and only receive the new font and
                        ' size.
                        If IsNumeric(ws.Range(c.Address).value) Then
                            ws.Range(c.Address).Font.Name = newfont
                            ws.Range(c.Address).Font.Color = ws.Range(c.Address).Font.Color
                            If Not IsDBNull(ws.Range(c.Address).Font.Size) Then
                                ' The new size is the table factor times the first character's
                                ' size, with a floor of 8: Limon at 18 becomes 9, and at 14
                                ' becomes 7 and then 8. A DBNull size, reported when sizes are
                                ' mixed, is set straight to 8.
                                ws.Range(c.Address).Font.Size = newsize * xlapp.Range(c.Address).Characters(1).Font.Size
                                If ws.Range(c.Address).Font.Size < 8 Then
                                    ws.Range(c.Address).Font.Size = 8
                                End If
                            Else
                                ws.Range(c.Address).Font.Size = 8
                            End If
                        Else
                            ws.Range(c.Address).Font.Name = newfont
                            If Not IsDBNull(ws.Range(c.Address).Font.Size) Then
                                ws.Range(c.Address).Font.Size = newsize * xlapp.Range(c.Address).Characters(1).Font.Size
                                If ws.Range(c.Address).Font.Size < 8 Then
                                    ws.Range(c.Address).Font.Size = 8
                                End If
                            Else
                                ws.Range(c.Address).Font.Size = 8
                            End If
                            ws.Range(c.Address).Font.Color = ws.Range(c.Address).Font.Color
                            'convert to unicode and write to cell
                            strFSNonUnicode.sentence = ws.Range(c.Address).Text
                            strFSNonUnicode.fontName = fontname
                            strFSUnicode = Form1.ConvertToUnicode.toUnicode(strFSNonUnicode)
                            ws.Range(c.Address).Value = strFSUnicode.sentence
                        End If
                    Else
                        strFSNonUnicode.fontName = newfont
                    End If
                    If Not (c Is Nothing) Then
                        ' Searches again from the active cell; the Loop Until test ends the walk
                        ' when the search yields the address stored in tmp.
                        c = ws.UsedRange.Find(What:="*", After:=xlapp.ActiveCell, LookIn:=Excel.XlFindLookIn.xlFormulas, LookAt:=Excel.XlLookAt.xlWhole, SearchOrder:=Excel.XlSearchOrder.xlByColumns, SearchDirection:=Excel.XlSearchDirection.xlNext, MatchCase:=False, SearchFormat:=True).FindNext
                        a = c.address
                    End If
                    strFSNonUnicode.fontName = newfont
                Loop Until tmp = c.Address
            Catch ex As Exception
                ' Also reached when the search finds nothing; GC.Collect runs before the next
                ' sheet is tried.
                GC.Collect()
            End Try
        Next

    End Sub

End Module
