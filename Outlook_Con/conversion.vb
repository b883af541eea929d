' Converts a Word document from legacy-encoded fonts to Unicode fonts. It changes the text through
' ConversionController, then sets a target font and scales the size. A set of parallel tables maps
' each legacy font name to a target font and a size factor, and ConvertDoc runs three
' search-and-replace passes per table entry over one range. convert is the entry point: it calls
' initial, stores the document in the module field, then works through comments, footnotes, inline
' shapes, the first section's header and footer, floating shapes, hyperlink and table-of-contents
' spacing, and finally the body. All procedures share module-level state: the progress form, the
' last-match bounds of each pass, the reused FormatString and the public skip flag, which every
' long loop checks so a True value stops the remaining work.
Imports Microsoft.Office.Interop

Module conversion
    ''' <summary>
    ''' Converter that strconvert sends text through; initial replaces it with a new instance, so
    ''' strconvert only works after initial has run.
    ''' </summary>
    Dim cc As ConversionAssembly.ConversionController = Nothing
    ''' <summary>
    ''' Reused for every strconvert call: its fontName and sentence are overwritten each time, so it
    ''' carries no text from one call to the next.
    ''' </summary>
    Dim fs As ConversionAssembly.FormatString = New ConversionAssembly.FormatString("", "")
    Dim output As ConversionAssembly.FormatString = Nothing

    Dim wapp As Microsoft.Office.Interop.Word.Application
    Dim wdoc As Microsoft.Office.Interop.Word.Document
    Dim wrng As Microsoft.Office.Interop.Word.Range
    Dim temp As String
    ''' <summary>
    ''' Public stop flag. initial and convert set it False, and every search loop in this module
    ''' tests it, ending its pass early when it reads True.
    ''' </summary>
    Public skip As Boolean

    ''' <summary>
    ''' Start and end of the previous match for each of the three passes. A pass ends when a search
    ''' returns the same bounds twice in a row. The Long type is needed because Word character
    ''' positions are read into them.
    ''' </summary>
    Dim findStart, supStart, subStart, findEnd, supEnd, subEnd As Long
    Dim spareIndex1, spareIndex2, spareIndex3 As Integer

    ''' <summary>
    ''' Three parallel tables indexed 0 to 143, 144 entries in all. At one index FN holds a legacy
    ''' font name, ChFN the font it becomes and Newsize the factor applied to its point size.
    ''' ConvertDoc walks them in index order, so an index must mean the same entry in all three.
    ''' </summary>
    Dim FN(143) As String
    Dim ChFN(143) As String
    Dim Newsize(143) As Double
    ''' <summary>
    ''' Output fields of fontsearch: the target font and size factor of the last name it recognized.
    ''' They keep the previous values when a lookup fails, so callers read them only after a True
    ''' result.
    ''' </summary>
    Public Unicodefont As String
    Public UnicodeSize As Double
    ''' <summary>
    ''' Form whose PBar ConvertDoc drives. initial takes it from the active form, so it must be set
    ''' before any pass runs.
    ''' </summary>
    Dim frm As Form1

    'Global Function subs-------------------------
    Sub initial()
        ' Clears the stop flag, creates a fresh converter, captures the active form and fills the
        ' font tables; convert calls this before any other pass so that frm, cc and the tables are
        ' ready.
        skip = False
        cc = New ConversionAssembly.ConversionController
        frm = System.Windows.Forms.Form.ActiveForm
        '----------------------------
        FN(0) = "Limon F1"
        ' Entries 0 to 19 use factor 0.5: a 20-point run in one of these fonts comes out at 10
        ' points after FindingConvert.
        ChFN(0) = "Khmer Mool"
        Newsize(0) = 0.5
        FN(1) = "Limon F2"
        ChFN(1) = "Khmer Mool"
        Newsize(1) = 0.5
        FN(2) = "Limon F3"
        ChFN(2) = "Khmer Mool"
        Newsize(2) = 0.5
        FN(3) = "Limon F4"
        ChFN(3) = "Khmer Mool"
        Newsize(3) = 0.5
        FN(4) = "Limon F5"
        ChFN(4) = "Khmer Mool"
        Newsize(4) = 0.5
        FN(5) = "Limon F6"
        ChFN(5) = "Khmer Mool"
        Newsize(5) = 0.5
        FN(6) = "Limon F7"
        ChFN(6) = "Khmer Mool"
        Newsize(6) = 0.5
        FN(7) = "Limon F8"
        ChFN(7) = "Khmer Mool"
        Newsize(7) = 0.5
        FN(8) = "Limon R1"
        ChFN(8) = "Khmer Mool"
        Newsize(8) = 0.5
        FN(9) = "Limon R2"
        ChFN(9) = "Khmer Mool"
        Newsize(9) = 0.5
        FN(10) = "Limon R3"
        ChFN(10) = "Khmer Mool"
        Newsize(10) = 0.5
        FN(11) = "Limon R4"
        ChFN(11) = "Khmer Mool"
        Newsize(11) = 0.5
        FN(12) = "Limon R5"
        ChFN(12) = "Khmer Mool"
        Newsize(12) = 0.5
        FN(13) = "Limon S1"
        ChFN(13) = "Khmer Kep"
        Newsize(13) = 0.5
        FN(14) = "Limon S2"
        ChFN(14) = "Khmer Kep"
        Newsize(14) = 0.5
        FN(15) = "Limon S3"
        ChFN(15) = "Khmer Kep"
        Newsize(15) = 0.5
        FN(16) = "Limon S4"
        ChFN(16) = "Khmer Kep"
        Newsize(16) = 0.5
        FN(17) = "Limon S5"
        ChFN(17) = "Khmer Kep"
        Newsize(17) = 0.5
        FN(18) = "Limon S6"
        ChFN(18) = "Khmer Kep"
        Newsize(18) = 0.5
        FN(19) = "Limon S7"
        ChFN(19) = "Khmer Kep"
        Newsize(19) = 0.5
        '-----------------------------------------------------------------------------------------
        FN(20) = "ABC-FANCY-01A"
        ' Entries 20 to 131 use factor 0.6, so a 20-point run becomes 12 points and a 16-point run
        ' 9.6 points.
        ChFN(20) = "Khmer Mool"
        Newsize(20) = 0.6
        FN(21) = "ABC-FANCY-02A"
        ChFN(21) = "Khmer Mool"
        Newsize(21) = 0.6
        FN(22) = "ABC-FANCY-03A"
        ChFN(22) = "Khmer Mool"
        Newsize(22) = 0.6
        FN(23) = "ABC-FANCY-04A"
        ChFN(23) = "Khmer Mool"
        Newsize(23) = 0.6
        FN(24) = "ABC-FANCY-05A"
        ChFN(24) = "Khmer Mool"
        Newsize(24) = 0.6
        FN(25) = "ABC-FANCY-06A"
        ChFN(25) = "Khmer Mool"
        Newsize(25) = 0.6
        FN(26) = "ABC-FANCY-07A"
        ChFN(26) = "Khmer Mool"
        Newsize(26) = 0.6
        FN(27) = "ABC-FANCY-08A"
        ChFN(27) = "Khmer Mool"
        Newsize(27) = 0.6
        FN(28) = "ABC-FANCY-09A"
        ChFN(28) = "Khmer Mool"
        Newsize(28) = 0.6
        FN(29) = "ABC-FANCY-10A"
        ChFN(29) = "Khmer Mool"
        Newsize(29) = 0.6
        FN(30) = "ABC-HEAD-01A"
        ChFN(30) = "Khmer Mool"
        Newsize(30) = 0.6
        FN(31) = "ABC-HEAD-02A"
        ChFN(31) = "Khmer Mool"
        Newsize(31) = 0.6
        FN(32) = "ABC-HEAD-03A"
        ChFN(32) = "Khmer Mool"
        Newsize(32) = 0.6
        FN(33) = "ABC-HEAD-04A"
        ChFN(33) = "Khmer Mool"
        Newsize(33) = 0.6
        FN(34) = "ABC-HEAD-05A"
        ChFN(34) = "Khmer Mool"
        Newsize(34) = 0.6
        FN(35) = "ABC-HEAD-06A"
        ChFN(35) = "Khmer Mool"
        Newsize(35) = 0.6
        FN(36) = "ABC-HEAD-07A"
        ChFN(36) = "Khmer Mool"
        Newsize(36) = 0.6
        FN(37) = "ABC-HEAD-08A"
        ChFN(37) = "Khmer Mool"
        Newsize(37) = 0.6
        FN(38) = "ABC-TEXT-01A"
        ChFN(38) = "Khmer Kep"
        Newsize(38) = 0.6
        FN(39) = "ABC-TEXT-02A"
        ChFN(39) = "Khmer Kep"
        Newsize(39) = 0.6
        FN(40) = "ABC-TEXT-03A"
        ChFN(40) = "Khmer Kep"
        Newsize(40) = 0.6
        FN(41) = "ABC-TEXT-04A"
        ChFN(41) = "Khmer Kep"
        Newsize(41) = 0.6
        FN(42) = "ABC-TEXT-05A"
        ChFN(42) = "Khmer Kep"
        Newsize(42) = 0.6
        FN(43) = "ABC-TEXT-06A"
        ChFN(43) = "Khmer Kep"
        Newsize(43) = 0.6
        FN(44) = "ABC-TEXT-07A"
        ChFN(44) = "Khmer Kep"
        Newsize(44) = 0.6
        FN(45) = "ABC-TEXT-08A"
        ChFN(45) = "Khmer Kep"
        Newsize(45) = 0.6
        FN(46) = "ABC-TEXT-09A"
        ChFN(46) = "Khmer Kep"
        Newsize(46) = 0.6
        FN(47) = "ABC-TEXT-10A"
        ChFN(47) = "Khmer Kep"
        Newsize(47) = 0.6
        FN(48) = "ABC-TEXT-11A"
        ChFN(48) = "Khmer Kep"
        Newsize(48) = 0.6
        FN(49) = "ABC-TEXT-12A"
        ChFN(49) = "Khmer Kep"
        Newsize(49) = 0.6
        FN(50) = "ABC-TEXT-13A"
        ChFN(50) = "Khmer Kep"
        Newsize(50) = 0.6
        FN(51) = "ABC-TEXT-14A"
        ChFN(51) = "Khmer Kep"
        Newsize(51) = 0.6
        FN(52) = "ABC-TEXT-15A"
        ChFN(52) = "Khmer Kep"
        Newsize(52) = 0.6
        FN(53) = "ABC-FANCY-01"
        ChFN(53) = "Khmer Mool"
        Newsize(53) = 0.6
        FN(54) = "ABC-FANCY-02"
        ChFN(54) = "Khmer Mool"
        Newsize(54) = 0.6
        FN(55) = "ABC-FANCY-03"
        ChFN(55) = "Khmer Mool"
        Newsize(55) = 0.6
        FN(56) = "ABC-FANCY-04"
        ChFN(56) = "Khmer Mool"
        Newsize(56) = 0.6
        FN(57) = "ABC-FANCY-05"
        ChFN(57) = "Khmer Mool"
        Newsize(57) = 0.6
        FN(58) = "ABC-FANCY-07"
        ChFN(58) = "Khmer Mool"
        Newsize(58) = 0.6
        FN(59) = "ABC-FANCY-09"
        ChFN(59) = "Khmer Mool"
        Newsize(59) = 0.6
        FN(60) = "ABC-FANCY-1"
        ChFN(60) = "Khmer Mool"
        Newsize(60) = 0.6
        FN(61) = "ABC-FANCY-10"
        ChFN(61) = "Khmer Mool"
        Newsize(61) = 0.6
        FN(62) = "ABC-FANCY-11"
        ChFN(62) = "Khmer Mool"
        Newsize(62) = 0.6
        FN(63) = "ABC-FANCY-12"
        ChFN(63) = "Khmer Mool"
        Newsize(63) = 0.6
        FN(64) = "ABC-FANCY-13"
        ChFN(64) = "Khmer Mool"
        Newsize(64) = 0.6
        FN(65) = "ABC-FANCY-14"
        ChFN(65) = "Khmer Mool"
        Newsize(65) = 0.6
        FN(66) = "ABC-FANCY-2"
        ChFN(66) = "Khmer Mool"
        Newsize(66) = 0.6
        FN(67) = "ABC-FANCY-3"
        ChFN(67) = "Khmer Mool"
        Newsize(67) = 0.6
        FN(68) = "ABC-FANCY-4"
        ChFN(68) = "Khmer Mool"
        Newsize(68) = 0.6
        FN(69) = "ABC-FANCY-5"
        ChFN(69) = "Khmer Mool"
        Newsize(69) = 0.6
        FN(70) = "ABC-FANCY-6"
        ChFN(70) = "Khmer Mool"
        Newsize(70) = 0.6
        FN(71) = "ABC-FANCY-7"
        ChFN(71) = "Khmer Mool"
        Newsize(71) = 0.6
        FN(72) = "ABC-FANCY-9"
        ChFN(72) = "Khmer Mool"
        Newsize(72) = 0.6
        FN(73) = "ABCFANCYFIVE"
        ChFN(73) = "Khmer Mool"
        Newsize(73) = 0.6
        FN(74) = "ABCFANCYFOUR"
        ChFN(74) = "Khmer Mool"
        Newsize(74) = 0.6
        FN(75) = "ABCFANCYONE"
        ChFN(75) = "Khmer Mool"
        Newsize(75) = 0.6
        FN(76) = "ABCFANCYSEVEN"
        ChFN(76) = "Khmer Mool"
        Newsize(76) = 0.6
        FN(77) = "ABCFANCYSIX"
        ChFN(77) = "Khmer Mool"
        Newsize(77) = 0.6
        FN(78) = "ABCFANCYTHREE"
        ChFN(78) = "Khmer Mool"
        Newsize(78) = 0.6
        FN(79) = "ABCFANCYTWO"
        ChFN(79) = "Khmer Mool"
        Newsize(79) = 0.6
        FN(80) = "ABC-HEAD-01"
        ChFN(80) = "Khmer Mool"
        Newsize(80) = 0.6
        FN(81) = "ABC-HEAD-02"
        ChFN(81) = "Khmer Mool"
        Newsize(81) = 0.6
        FN(82) = "ABC-HEAD-03"
        ChFN(82) = "Khmer Mool"
        Newsize(82) = 0.6
        FN(83) = "ABC-HEAD-04"
        ChFN(83) = "Khmer Mool"
        Newsize(83) = 0.6
        FN(84) = "ABC-HEAD-05"
        ChFN(84) = "Khmer Mool"
        Newsize(84) = 0.6
        FN(85) = "ABC-HEAD-06"
        ChFN(85) = "Khmer Mool"
        Newsize(85) = 0.6
        FN(86) = "ABC-HEAD-07"
        ChFN(86) = "Khmer Mool"
        Newsize(86) = 0.6
        FN(87) = "ABC-HEAD-08"
        ChFN(87) = "Khmer Mool"
        Newsize(87) = 0.6
        FN(88) = "ABC-HEAD-1"
        ChFN(88) = "Khmer Mool"
        Newsize(88) = 0.6
        FN(89) = "ABC-HEAD-2"
        ChFN(89) = "Khmer Mool"
        Newsize(89) = 0.6
        FN(90) = "ABC-HEAD-3"
        ChFN(90) = "Khmer Mool"
        Newsize(90) = 0.6
        FN(91) = "ABC-HEAD-5"
        ChFN(91) = "Khmer Mool"
        Newsize(91) = 0.6
        FN(92) = "ABC-HEAD-6"
        ChFN(92) = "Khmer Mool"
        Newsize(92) = 0.6
        FN(93) = "ABCHEADFIVE"
        ChFN(93) = "Khmer Mool"
        Newsize(93) = 0.6
        FN(94) = "ABCHEADFOUR"
        ChFN(94) = "Khmer Mool"
        Newsize(94) = 0.6
        FN(95) = "ABCHEADONE"
        ChFN(95) = "Khmer Mool"
        Newsize(95) = 0.6
        FN(96) = "ABC-HEAD-ONE"
        ChFN(96) = "Khmer Mool"
        Newsize(96) = 0.6
        FN(97) = "ABC-HEAD-SIX"
        ChFN(97) = "Khmer Mool"
        Newsize(97) = 0.6
        FN(98) = "ABCHEADTHREE"
        ChFN(98) = "Khmer Mool"
        Newsize(98) = 0.6
        FN(99) = "ABCHEADTWO"
        ChFN(99) = "Khmer Mool"
        Newsize(99) = 0.6
        FN(100) = "ABC-TEXT-01"
        ChFN(100) = "Khmer Kep"
        Newsize(100) = 0.6
        FN(101) = "ABC-TEXT-02"
        ChFN(101) = "Khmer Kep"
        Newsize(101) = 0.6
        FN(102) = "ABC-TEXT-03"
        ChFN(102) = "Khmer Kep"
        Newsize(102) = 0.6
        FN(103) = "ABC-TEXT-04"
        ChFN(103) = "Khmer Kep"
        Newsize(103) = 0.6
        FN(104) = "ABC-TEXT-05"
        ChFN(104) = "Khmer Kep"
        Newsize(104) = 0.6
        FN(105) = "ABC-TEXT-06"
        ChFN(105) = "Khmer Kep"
        Newsize(105) = 0.6
        FN(106) = "ABC-TEXT-07"
        ChFN(106) = "Khmer Kep"
        Newsize(106) = 0.6
        FN(107) = "ABC-TEXT-08"
        ChFN(107) = "Khmer Kep"
        Newsize(107) = 0.6
        FN(108) = "ABC-TEXT-09"
        ChFN(108) = "Khmer Kep"
        Newsize(108) = 0.6
        FN(109) = "ABC-TEXT-1"
        ChFN(109) = "Khmer Kep"
        Newsize(109) = 0.6
        FN(110) = "ABC-TEXT-10"
        ChFN(110) = "Khmer Kep"
        Newsize(110) = 0.6
        FN(111) = "ABC-TEXT-11"
        ChFN(111) = "Khmer Kep"
        Newsize(111) = 0.6
        FN(112) = "ABC-TEXT-12"
        ChFN(112) = "Khmer Kep"
        Newsize(112) = 0.6
        FN(113) = "ABC-TEXT-13"
        ChFN(113) = "Khmer Kep"
        Newsize(113) = 0.6
        FN(114) = "ABC-TEXT-14"
        ChFN(114) = "Khmer Kep"
        Newsize(114) = 0.6
        FN(115) = "ABC-TEXT-15"
        ChFN(115) = "Khmer Kep"
        Newsize(115) = 0.6
        FN(116) = "ABC-TEXT-16"
        ChFN(116) = "Khmer Kep"
        Newsize(116) = 0.6
        FN(117) = "ABC-TEXT-17"
        ChFN(117) = "Khmer Kep"
        Newsize(117) = 0.6
        FN(118) = "ABC-TEXT-18"
        ChFN(118) = "Khmer Kep"
        Newsize(118) = 0.6
        FN(119) = "ABC-TEXT-19"
        ChFN(119) = "Khmer Kep"
        Newsize(119) = 0.6
        FN(120) = "ABC-TEXT-21"
        ChFN(120) = "Khmer Kep"
        Newsize(120) = 0.6
        FN(121) = "ABC-TEXT-23"
        ChFN(121) = "Khmer Kep"
        Newsize(121) = 0.6
        FN(122) = "ABC-TEXT-24"
        ChFN(122) = "Khmer Kep"
        Newsize(122) = 0.6
        FN(123) = "ABC-TEXT-3"
        ChFN(123) = "Khmer Kep"
        Newsize(123) = 0.6
        FN(124) = "ABCTEXTFIVE"
        ChFN(124) = "Khmer Kep"
        Newsize(124) = 0.6
        FN(125) = "ABCTEXTFOUR"
        ChFN(125) = "Khmer Kep"
        Newsize(125) = 0.6
        FN(126) = "ABCTEXTONE"
        ChFN(126) = "Khmer Kep"
        Newsize(126) = 0.6
        FN(127) = "ABCTEXTSEVEN"
        ChFN(127) = "Khmer Kep"
        Newsize(127) = 0.6
        FN(128) = "ABCTEXTSIX"
        ChFN(128) = "Khmer Kep"
        Newsize(128) = 0.6
        FN(129) = "ABCTEXTTHREE"
        ChFN(129) = "Khmer Kep"
        Newsize(129) = 0.6

        FN(130) = "ABC-TEXT-TWELVE"
        ChFN(130) = "Khmer Kep"
        Newsize(130) = 0.6

        FN(131) = "ABCTEXTTWO"
        ChFN(131) = "Khmer Kep"
        Newsize(131) = 0.6

        FN(132) = "Khek Anlongvill"
        ChFN(132) = "Khmer Kep"
        ' Entries 132 to 143 use factor 1.0, which keeps the original point size while the font
        ' name changes.
        Newsize(132) = 1.0

        FN(133) = "Khek Battambang"
        ChFN(133) = "Khmer Kep"
        Newsize(133) = 1.0

        FN(134) = "Khek Huysavy"
        ChFN(134) = "Khmer Mool"
        Newsize(134) = 1.0

        FN(135) = "Khek Mool"
        ChFN(135) = "Khmer Mool"
        Newsize(135) = 1.0

        FN(136) = "Khek Riel"
        ChFN(136) = "Khmer Kep"
        Newsize(136) = 1.0

        FN(137) = "Khek Sambot"
        ChFN(137) = "Khmer Kep"
        Newsize(137) = 1.0

        FN(138) = "Khek Samreth"
        ChFN(138) = "Khmer Kep"
        Newsize(138) = 1.0

        FN(139) = "Khek Sangker"
        ChFN(139) = "Khmer Kep"
        Newsize(139) = 1.0

        FN(140) = "Khek Sattawat"
        ChFN(140) = "Khmer Kep"
        Newsize(140) = 1.0

        FN(141) = "Khek Sovannak"
        ChFN(141) = "Khmer Kep"
        Newsize(141) = 1.0

        FN(142) = "Khek Vannserey"
        ChFN(142) = "Khmer Kep"
        Newsize(142) = 1.0

        FN(143) = "Khek Wat Sangker"
        ChFN(143) = "Khmer Mool"
        Newsize(143) = 1.0


    End Sub
    Sub convert(ByRef wdoc As Microsoft.Office.Interop.Word.Document)

        ' Any failing statement here is skipped and the next one runs, so one failed pass does not
        ' stop the later ones.
        On Error Resume Next
        ' A cancel left over from an earlier run is cleared; initial clears skip again.
        skip = False
        initial()
        ' hyperlink reads the module-level wdoc rather than taking a parameter, so this assignment
        ' must come before the call to hyperlink.
        conversion.wdoc = wdoc


        ' Comments, footnotes, inline shapes, header and footer, and floating shapes go first, and
        ' the body last. ILshapeSearch sets inline-shape anchors to Arial before the body pass,
        ' and the body pass only matches legacy-font text, so those anchors stay out of it.
        CommentSearch(wdoc)
        FootNoteSearch(wdoc)
        ILshapeSearch(wdoc)
        HFSearch(wdoc)
        ShapeSearch(wdoc)
        ' Runs before the body pass, so the spaces it inserts are already in the target font and
        ' the legacy-font searches never match them.
        hyperlink()
        ConvertDoc(wdoc.Content)
        ' After the body text has changed fonts and sizes, page numbers in each table of contents
        ' are refreshed; each table gets the update call twice.
        If wdoc.TablesOfContents.Count >= 1 Then
            Dim i As Integer
            For i = 1 To wdoc.TablesOfContents.Count
                wdoc.TablesOfContents.Item(i).UpdatePageNumbers()
                wdoc.TablesOfContents.Item(i).UpdatePageNumbers()
            Next
        End If
        GC.Collect()
    End Sub
    ''' <summary>
    ''' Maps a legacy font name to its Unicode font and size factor, which it leaves in Unicodefont
    ''' and UnicodeSize for the caller. It returns True only for the names listed below. Any other
    ''' name, or a failure reading the font, returns False and leaves both fields unchanged. These
    ''' entries must stay in step with the FN, ChFN and Newsize table in initial.
    ''' </summary>
    Function fontsearch(ByVal run As Object, ByVal isRange As Boolean) As Boolean


        ' Any exception while reading the font name or matching it lands in the empty Catch, so
        ' the function returns its default False.
        Try
            ' Lets pending window messages run, which keeps the form responsive during the many
            ' calls made from the passes.
            System.Windows.Forms.Application.DoEvents()
            Dim wrngfont As String
            ' isRange True reads a Word range's Font.Name; False reads the FontName of a text
            ' effect such as an inline shape's.
            If isRange = True Then
                ' Word reads the font of the whole range here; only a name that exactly equals one
                ' of the cases below gives a True result.
                wrngfont = run.Font.Name
            Else
                wrngfont = run.FontName
            End If

            ' The first matching case sets the size factor, target font and return value together.
            ' A name with no case falls through with the return value left False and both output
            ' fields untouched.
            Select Case wrngfont
                Case "Limon F1"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "Limon R3"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "Limon F2"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "Limon R4"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "Limon F3"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "Limon R5"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "Limon F4"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "Limon S1"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "Limon F5"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "Limon S2"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "Limon F6"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "Limon S3"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "Limon F7"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "Limon S4"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "Limon F8"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "Limon S5"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "Limon R1"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "Limon S6"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "Limon R2"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "Limon S7"
                    UnicodeSize = 0.5
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-FANCY-01A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True


                Case "ABCFANCYSEVEN"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True


                Case "ABC-FANCY-02A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABCFANCYSIX"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True


                Case "ABC-FANCY-03A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABCFANCYTHREE"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-FANCY-04A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABCFANCYTWO"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-FANCY-05A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-01"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-FANCY-06A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True


                Case "ABC-HEAD-02"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-FANCY-07A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-03"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-FANCY-08A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True


                Case "ABC-HEAD-04"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-FANCY-09A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True


                Case "ABC-HEAD-05"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-FANCY-10A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-06"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-01A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-07"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-02A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True


                Case "ABC-HEAD-08"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-03A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True


                Case "ABC-HEAD-1"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-04A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-2"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-05A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-3"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-06A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-5"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-07A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-6"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-HEAD-08A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABCHEADFIVE"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-TEXT-01A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True


                Case "ABCHEADFOUR"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-TEXT-02A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABCHEADONE"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-TEXT-03A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-HEAD-ONE"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-04A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-HEAD-SIX"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-05A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABCHEADTHREE"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-06A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABCHEADTWO"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-TEXT-07A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-TEXT-01"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-TEXT-08A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-TEXT-02"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-TEXT-09A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-TEXT-03"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True


                Case "ABC-TEXT-10A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-TEXT-04"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-TEXT-11A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-TEXT-05"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-TEXT-12A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-TEXT-06"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-TEXT-13A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-TEXT-07"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-TEXT-14A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-TEXT-08"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-TEXT-15A"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-TEXT-09"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-FANCY-01"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-1"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-FANCY-02"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-10"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-FANCY-03"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-11"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-FANCY-04"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-12"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-FANCY-05"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-13"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-FANCY-07"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-14"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-FANCY-09"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-TEXT-15"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-FANCY-1"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-16"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-FANCY-10"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-17"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-FANCY-11"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-18"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-FANCY-12"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-19"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-FANCY-13"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABC-TEXT-21"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABC-FANCY-14"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-TEXT-23"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-FANCY-2"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-TEXT-24"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-FANCY-3"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-TEXT-3"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-FANCY-4"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABCTEXTFIVE"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-FANCY-5"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABCTEXTFOUR"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-FANCY-6"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABCTEXTONE"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-FANCY-7"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABCTEXTSEVEN"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABC-FANCY-9"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABCTEXTSIX"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABCFANCYFIVE"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABCTEXTTHREE"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True

                Case "ABCFANCYFOUR"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True

                Case "ABC-TEXT-TWELVE"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "ABCFANCYONE"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "ABCTEXTTWO"
                    UnicodeSize = 0.6
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "Khek Anlongvill"
                    UnicodeSize = 1.0
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "Khek Samreth"
                    UnicodeSize = 1.0
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "Khek Battambang"
                    UnicodeSize = 1.0
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "Khek Sangker"
                    UnicodeSize = 1.0
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "Khek Huysavy"
                    UnicodeSize = 1.0
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "Khek Sattawat"
                    UnicodeSize = 1.0
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "Khek Mool"
                    UnicodeSize = 1.0
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
                Case "Khek Sovannak"
                    UnicodeSize = 1.0
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "Khek Riel"
                    UnicodeSize = 1.0
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "Khek Vannserey"
                    UnicodeSize = 1.0
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "Khek Sambot"
                    UnicodeSize = 1.0
                    Unicodefont = "Khmer Kep"
                    fontsearch = True
                Case "Khek Wat Sangker"
                    UnicodeSize = 1.0
                    Unicodefont = "Khmer Mool"
                    fontsearch = True
            End Select

        Catch ex As Exception

        End Try


    End Function
    'Comments Search start---------------------------------------------------------------------------------
    Sub CommentSearch(ByRef wdoc As Microsoft.Office.Interop.Word.Document)
        ' Each comment's anchor in the body is switched to the target font, then the comment text
        ' gets the full set of font passes.
        On Error Resume Next
        ' A stop requested before this point skips comments entirely; within the loop the check is
        ' left to ConvertDoc.
        If skip = True Then
            Exit Sub
        End If

        If wdoc.Comments.Count >= 1 Then
            Dim i As Integer 'setup a loop counter to iterate over each comment 

            ' Comments are addressed by index from 1 to Count, following Word's one-based
            ' collections.
            For i = 1 To wdoc.Comments.Count
                System.Windows.Forms.Application.DoEvents()

                ' Only the reference mark in the document body gets a new font name here; its size
                ' and text are left as they are.
                wdoc.Comments.Item(i).Reference.Font.Name = "Khmer Kep"

                ' Each comment costs a full ConvertDoc run, 144 entries times three searches, so
                ' many comments make this step long.
                ConvertDoc(wdoc.Comments(i).Range)
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Runs every table entry over one range, in index order. For each entry it does the
    ''' superscript pass, then the subscript pass, then the general pass, so one range gets 3 × 144
    ''' = 432 searches. The parameter may be any Word range, such as the body, a comment, a
    ''' footnote, a header or a shape's text.
    ''' </summary>
    Sub ConvertDoc(ByVal wdoc As Object)
        On Error Resume Next
        Dim k As Integer

        ' The bar's maximum is UBound(FN), which is 143, and it goes up by one per entry. A full
        ' run therefore brings it to its maximum, and every call starts it again from zero.
        frm.PBar.Maximum = UBound(FN)
        frm.PBar.Value = 0

        For k = 0 To UBound(FN)
            ' The stop flag is tested before each entry, so a stop ends this range after the entry
            ' in progress; the passes also test it inside their own loops.
            If skip = True Then
                Exit For
            End If
            frm.PBar.Increment(1)

            System.Windows.Forms.Application.DoEvents()

            ' The superscript and subscript passes run before the general pass because
            ' FindingConvert searches by font name alone. If it ran first it would take those runs
            ' too and scale their size, instead of giving them the fixed 12 points.
            SuperScript(wdoc, FN(k), ChFN(k), Newsize(k))
            SubScript(wdoc, FN(k), ChFN(k), Newsize(k))
            FindingConvert(wdoc, FN(k), ChFN(k), Newsize(k))

        Next
    End Sub

    'Start Finding Converting function ------------------------------------------------------------------------
    Sub FindingConvert(ByVal wrng As Object, ByVal strfont As String, ByVal ChangeToFont As String, ByVal ChangeToSize As Double)
        ' Finds each run of text in the legacy font strfont within wrng. It sets the run to
        ' ChangeToFont, scales its size by ChangeToSize and replaces its text with the converted
        ' text. Because errors are skipped, a failed conversion leaves the run as it was, and the
        ' repeated-bounds check below then ends the loop.
        On Error Resume Next
        Dim rngFind As Object
        ' When Execute on this Find object succeeds, Word moves wrng onto the match, so below this
        ' point wrng is the found run and not the range first passed in.
        rngFind = wrng.Find()

        Do
            If skip Then
                Exit Do
            End If


            System.Windows.Forms.Application.DoEvents()
            ' Formatting criteria are cleared and set again on each pass so that nothing from an
            ' earlier search carries over. With an empty FindText and Format on, the search
            ' matches by font name alone.
            rngFind.ClearFormatting()
            rngFind.Font.Name = strfont
            rngFind.format = True
            ' With wdFindContinue the search wraps round instead of stopping at the end, so the
            ' loop relies on the three exit tests below to finish.
            rngFind.Wrap = Word.WdFindWrap.wdFindContinue
            rngFind.Execute(FindText:="", Forward:=True)

            ' No more text in the legacy font: the pass for this entry is done.
            If rngFind.Found <> True Then
                Exit Do
            End If
            ' Same bounds as the last match means the previous change did not take. For example,
            ' if the run at 10 to 25 was found and still reads 10 to 25 on the next search, the
            ' loop stops instead of repeating forever.
            If findStart = wrng.start And findEnd = wrng.end Then
                Exit Do
            End If

            ' A match that already reads as the target font also ends the pass for this entry.
            If wrng.font.name = ChangeToFont Then
                Exit Do
            End If


            ' These bounds are kept for the repeated-match test on the next turn of the loop.
            findStart = wrng.Start
            findEnd = wrng.End

            wdoc.Range.SetRange(findStart, findEnd)


            If wrng.Text IsNot Nothing Then
                ' A lone paragraph mark or space only has its font and size changed and its text
                ' is never converted; a 14-point space with factor 0.5 becomes 7 points.
                If wrng.text = Chr(13) Or wrng.text = " " Then
                    wrng.Font.Name = ChangeToFont
                    wrng.Font.Size = (wrng.Font.Size) * ChangeToSize
                Else
                    ' A trailing paragraph mark gets the target font and a scaled size before the
                    ' rest of the run changes, based on the size the whole range reports at that
                    ' moment.
                    If wrng.Characters.Last.Text = Chr(13) Then
                        If wdoc.Range.Text IsNot Nothing Then
                            wrng.Characters.Last.Font.Name = ChangeToFont
                            wrng.Characters.Last.Font.Size = wrng.Font.Size * ChangeToSize
                            wdoc.Range.SetRange(findStart, findEnd)

                        End If


                    End If


                    ' A run whose font name reads as empty is left unchanged; when the search
                    ' returns it again, the repeated-bounds test ends the pass.
                    If wrng.font.name <> "" Then
                        wrng.FormattedText.ParagraphFormat.Alignment = wrng.FormattedText.ParagraphFormat.Alignment
                        With wrng.Font
                            .Bold = .Bold
                            .Italic = .Italic
                            .Underline = .Underline
                            .Color = .Color
                        End With
                        System.Windows.Forms.Application.DoEvents()

                        ' The font is renamed before the text changes. The conversion below is
                        ' given strfont, not the run's current name, so the order does not affect
                        ' which encoding is converted from.
                        wrng.Font.Name = ChangeToFont
                        ' The new size comes from the first character times the factor; a 16-point
                        ' first character with factor 0.6 gives 9.6. If that size reads as
                        ' 9999999, the run is set to 12 points instead.
                        If CSng(wrng.Characters(1).Font.Size) = 9999999 Then
                            wrng.Font.Size = 12
                        Else
                            wrng.Font.Size = (wrng.Characters(1).Font.Size) * ChangeToSize
                        End If

                        ' The run's text is replaced with the converter's output for the legacy
                        ' font strfont.
                        wrng.Text = strconvert(wrng.Text, strfont)

                    End If
                End If

            End If

        Loop While rngFind.Found = True
        ' The bounds are reset to zero after each pass. Otherwise the next entry's pass would
        ' compare its first match with this entry's last one, and could stop at once if the bounds
        ' happened to match.
        rngFind = Nothing
        findStart = Nothing
        findEnd = Nothing
    End Sub
    'Find convert finished--------------------------
    Sub hyperlink()

        ' Works on the module-level wdoc that convert set. It inserts one space before and one
        ' after each hyperlink and each table of contents, and gives each inserted space the
        ' target font.
        Dim link As Microsoft.Office.Interop.Word.Hyperlink
        ' Any nonzero count counts as True here, so the loop only runs when the document has at
        ' least one hyperlink.
        If wdoc.Hyperlinks.Count Then

            For Each link In wdoc.Hyperlinks

                ' Setting Text on a collapsed range at the link's start inserts a space there. The
                ' next line reads the link's bounds again after that insertion and sets one
                ' character to the target font.
                wdoc.Range(link.Range.Start, link.Range.Start).Text = " "
                wdoc.Range(link.Range.Start, link.Range.Start + 1).Font.Name = "Khmer Kep"

                ' The same is done at the link's end: a space is inserted and the character just
                ' before the end, as the bounds read after the insertion, gets the target font.
                ' Each link adds two characters to the document.
                wdoc.Range(link.Range.End, link.Range.End).Text = " "
                wdoc.Range(link.Range.End - 1, link.Range.End).Font.Name = "Khmer Kep"


            Next link
        End If


        ' Each table of contents gets the same treatment as a hyperlink, a target-font space
        ' inserted at its start and another at its end.
        If wdoc.TablesOfContents.Count >= 1 Then
            Dim i As Integer
            For i = 1 To wdoc.TablesOfContents.Count
                wdoc.Range(wdoc.TablesOfContents.Item(i).Range.Start, wdoc.TablesOfContents.Item(i).Range.Start).Text = " "
                wdoc.Range(wdoc.TablesOfContents.Item(i).Range.Start, wdoc.TablesOfContents.Item(i).Range.Start + 1).Font.Name = "Khmer Kep"

                wdoc.Range(wdoc.TablesOfContents.Item(i).Range.End, wdoc.TablesOfContents.Item(i).Range.End).Text = " "
                wdoc.Range(wdoc.TablesOfContents.Item(i).Range.End - 1, wdoc.TablesOfContents.Item(i).Range.End).Font.Name = "Khmer Kep"

            Next
        End If
    End Sub
    'Finding Super Script start----------------------------------------------------------------------------------
    Sub SuperScript(ByVal wrng As Object, ByVal strfont As String, ByVal ChangeToFont As String, ByVal ChangeToSize As Double)
        ' Same search loop as FindingConvert, but only for superscripted runs in strfont. A match
        ' gets converted text, ChangeToFont and a fixed size of 12 points; ChangeToSize is not
        ' applied here.
        On Error Resume Next

        Dim rngSup As Object
        rngSup = wrng.Find

        Do
            If skip = True Then
                Exit Do
            End If

            System.Windows.Forms.Application.DoEvents()
            rngSup.ClearFormatting()
            rngSup.format = True
            ' Superscript and font name together form the criteria, with an empty FindText, so
            ' only superscripted runs in this legacy font match.
            rngSup.font.Superscript = True
            rngSup.Font.Name = strfont
            rngSup.Wrap = Word.WdFindWrap.wdFindContinue
            rngSup.Execute(FindText:="", Forward:=True)
            ' Format is switched off once Execute returns; ClearFormatting and the lines after it
            ' switch it on again at the start of each loop.
            rngSup.format = False
            If rngSup.Found <> True Then
                Exit Do
            End If


            ' The bounds are compared with the superscript pass's previous match, which is kept
            ' apart from the general pass's bounds.
            If supStart = wrng.start And supEnd = wrng.end Then
                Exit Do
            End If
            If wrng.font.name = ChangeToFont Then
                Exit Do
            End If


            supStart = wrng.Start

            supEnd = wrng.End
            wdoc.Range.SetRange(supStart, supEnd)

            ' fontsearch serves here only as a guard that the run's name is a known legacy font;
            ' the target font and size come from this procedure's parameters, not from Unicodefont
            ' or UnicodeSize.
            If fontsearch(wrng, True) = True Then
                System.Windows.Forms.Application.DoEvents()
                ' The text is converted while the run still carries its legacy font, because
                ' strconvert is given the run's current font name; renaming it first would pass
                ' the target font instead.
                wrng.text = strconvert(wrng.text, wrng.font.name)
                wrng.font.name = ChangeToFont
                wrng.font.size = 12
            End If
        Loop While rngSup.Found = True

        rngSup = Nothing
    End Sub
    'Super script end -----------------------------------------------------------
    Sub SubScript(ByVal wrng As Object, ByVal strfont As String, ByVal ChangeToFont As String, ByVal ChangeToSize As Double)
        ' Subscript version of SuperScript: it matches subscripted runs in strfont, converts them
        ' using the run's own font name and sets them to ChangeToFont at 12 points.
        On Error Resume Next

        Dim rngSub As Object
        rngSub = wrng.Find

        Do
            If skip Then
                Exit Do
            End If
            System.Windows.Forms.Application.DoEvents()
            rngSub.ClearFormatting()
            rngSub.format = True
            rngSub.Font.Name = strfont
            rngSub.font.Subscript = True

            ' Like FindingConvert and SuperScript, this search uses wdFindContinue. The repeated-bounds
            ' check and the target-font check are what end the loop once a match comes round again.
            rngSub.Wrap = Word.WdFindWrap.wdFindContinue
            rngSub.Execute(FindText:="", Forward:=True)
            rngSub.format = False
            If rngSub.Found <> True Then
                Exit Do
            End If


            ' Uses its own pair of previous-match bounds, so the superscript and general passes
            ' cannot end this loop through their matches.
            If subStart = wrng.start And subEnd = wrng.end Then
                Exit Do
            End If
            If wrng.font.name = ChangeToFont Then
                Exit Do
            End If
            subStart = wrng.Start
            subEnd = wrng.End
            wdoc.Range.SetRange(subStart, subEnd)
            If fontsearch(wrng, True) = True Then
                System.Windows.Forms.Application.DoEvents()

                ' As in SuperScript, the conversion runs before the font is renamed, so the
                ' converter gets the legacy name still on the run.
                wrng.text = strconvert(wrng.text, wrng.font.name)
                wrng.font.name = ChangeToFont
                wrng.font.size = 12
            End If

        Loop While rngSub.Found = True
        rngSub = Nothing

    End Sub
    Sub FootNoteSearch(ByRef wdoc As Microsoft.Office.Interop.Word.Document)
        ' Each footnote with text has its reference mark set to the target font at 12 points and
        ' two characters just before the footnote text set to the target font. Then its text gets
        ' the full ConvertDoc passes.
        On Error Resume Next
        If skip = True Then
            Exit Sub
        End If

        If wdoc.Footnotes.Count >= 1 Then
            Dim i As Integer
            Dim rng As Word.Range 'declare a range var

            For i = 1 To wdoc.Footnotes.Count
                System.Windows.Forms.Application.DoEvents()
                ' Footnotes whose range text is empty are passed over, with no change to their
                ' reference marks.
                If wdoc.Footnotes.Item(i).Range.Text.Length <> 0 Then

                    wdoc.Footnotes.Item(i).Reference.Font.Name = "Khmer Kep"
                    wdoc.Footnotes.Item(i).Reference.Font.Size = 12

                    ' Range returns a new Range object, so moving rng does not change the footnote
                    ' itself. If the footnote text starts at position 100, rng ends up covering
                    ' positions 98 to 100.
                    rng = wdoc.Footnotes.Item(i).Range
                    rng.Start = wdoc.Footnotes.Item(i).Range.Start - 2

                    rng.End = rng.Start + 2
                    rng.Font.Name = "Khmer Kep"

                    ' The footnote range is fetched again here, so the two-character adjustment to
                    ' rng has no effect on what ConvertDoc searches.
                    ConvertDoc(wdoc.Footnotes(i).Range)
                End If

            Next i
        End If
    End Sub

    Sub HFSearch(ByRef wdoc As Microsoft.Office.Interop.Word.Document)
        ' Only the primary header and footer of section 1 are handled; other sections and the
        ' first-page or even-page variants do not pass through this procedure.
        On Error Resume Next


        Dim myFooter, myHeader

        myFooter = wdoc.Sections(1).Footers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary)
        myHeader = wdoc.Sections(1).Headers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary)
        ' The stop flag is read after the header and footer objects are fetched, so a stop still
        ' performs those two reads but changes nothing.
        If skip = True Then
            Exit Sub
        End If


        If myHeader.Exists = True Then

            ' A header whose text is one character long or shorter, such as one holding only its
            ' paragraph mark, is skipped.
            If myHeader.Range.Text.Length > 1 Then
                ' The bar is reset here, and ConvertDoc also resets it when it starts.
                frm.PBar.Value = 0

                ConvertDoc(myHeader.Range)
            End If

        End If


        If myFooter.Exists = True Then

            If myFooter.Range.Text.length > 1 Then
                frm.PBar.Value = 0

                ConvertDoc(myFooter.Range)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the converter's output for str, read as text in the legacy font fontname.
    ''' FindingConvert passes its table name, SuperScript and SubScript pass the run's name before
    ''' renaming, and the shape procedures pass the text effect's FontName.
    ''' </summary>
    Function strconvert(ByVal str As String, ByVal fontname As String) As String

        On Error Resume Next
        ' Both fields of the shared fs object are overwritten on each call, so whatever fs held
        ' from an earlier run is replaced before conversion.
        fs.fontName = fontname
        fs.sentence = str

        System.Windows.Forms.Application.DoEvents()

        ' The font name set above is passed to the converter together with the text; output is
        ' overwritten on every call, first with the text itself, so a failed conversion gives it
        ' back as it was rather than an earlier call's output.
        output = fs
        output = cc.toUnicode(fs)

        Return output.sentence
    End Function
    ''' <summary>
    ''' Hands each floating shape in the main document to ShapeConvert, checking the stop flag
    ''' before each one.
    ''' </summary>
    Sub ShapeSearch(ByVal wdoc As Microsoft.Office.Interop.Word.Document)
        On Error Resume Next

        If wdoc.Shapes.Count >= 1 Then
            System.Windows.Forms.Application.DoEvents()
            Dim shape As Object
            For Each shape In wdoc.Shapes
                System.Windows.Forms.Application.DoEvents()
                If skip = True Then
                    Exit For
                End If
                ' When a shape holds text, ShapeConvert runs a full ConvertDoc over it, which
                ' resets the progress bar for that shape.
                ShapeConvert(shape)
            Next

        End If

    End Sub
    ''' <summary>
    ''' Sets the range of each inline shape in the document to Arial. For picture-type shapes whose
    ''' text effect uses a recognized legacy font, it then converts the text effect and gives it the
    ''' font and size factor fontsearch found.
    ''' </summary>
    Sub ILshapeSearch(ByVal wdocs As Object)
        Dim Inlineshape As Microsoft.Office.Interop.Word.InlineShape
        Try

            If wdocs.InlineShapes.Count >= 1 Then

                For Each Inlineshape In wdocs.InlineShapes
                    System.Windows.Forms.Application.DoEvents()
                    ' The anchor is set to Arial twice, once before and once after a SetRange to
                    ' its own bounds. This keeps the anchor out of the later body pass, which only
                    ' matches legacy-font text.
                    Inlineshape.Range.Font.Name = "Arial"
                    Inlineshape.Range.SetRange(Inlineshape.Range.Start, Inlineshape.Range.End)
                    Inlineshape.Range.Font.Name = "Arial"

                    ' The cancel check runs after this shape's range has already been set to Arial,
                    ' so cancelling still changes the current shape.
                    If skip Then
                        Exit For
                    End If

                    ' Only wdInlineShapePicture is examined; other inline shape types keep the
                    ' Arial anchor and nothing else changes.
                    Select Case Inlineshape.Type
                        Case Word.WdInlineShapeType.wdInlineShapePicture

                            ' With isRange False, fontsearch reads the text effect's FontName. On
                            ' a True result it also leaves the target font and factor in
                            ' Unicodefont and UnicodeSize, which the next lines use.
                            If fontsearch(Inlineshape.TextEffect, False) = True Then
                                System.Windows.Forms.Application.DoEvents()
                                ' The text effect's legacy font name is passed to the converter
                                ' before it is replaced on the next line, so the conversion reads
                                ' the text in its original encoding.
                                Inlineshape.TextEffect.Text = strconvert(Inlineshape.TextEffect.Text, Inlineshape.TextEffect.FontName)
                                Inlineshape.TextEffect.FontName = Unicodefont
                                ' The size comes from the shared factor; a 36-point text effect
                                ' with factor 0.6 becomes 21.6 points.
                                Inlineshape.TextEffect.FontSize = Inlineshape.TextEffect.FontSize * UnicodeSize
                                Inlineshape.Range.Font.Name = "Arial"
                            End If
                    End Select
                Next
            End If
        Catch ex As Exception
            ' If an exception escapes the loop, the shape being processed at that moment gets its
            ' anchor set to Arial and the loop does not resume.
            Inlineshape.Range.Font.Name = "Arial"
        End Try
    End Sub

    ''' <summary>
    ''' Converts one floating shape for ShapeSearch. A WordArt shape's text effect goes the way
    ''' ILshapeSearch takes an inline one; any other shape's text goes through the same font passes
    ''' as the body.
    ''' </summary>
    Sub ShapeConvert(ByVal wshape As Object)
        On Error Resume Next
        ' A text-effect shape is converted directly: its text goes through strconvert with its own
        ' font name, then it gets Unicodefont at its size times UnicodeSize.
        If wshape.Type = Microsoft.Office.Core.MsoShapeType.msoTextEffect Then
            If fontsearch(wshape.TextEffect, False) = True Then
                wshape.TextEffect.Text = strconvert(wshape.TextEffect.Text, wshape.TextEffect.FontName)
                wshape.TextEffect.FontName = Unicodefont
                wshape.TextEffect.FontSize = wshape.TextEffect.FontSize * UnicodeSize
            End If
        ElseIf wshape.TextFrame.HasText Then
            ConvertDoc(wshape.TextFrame.TextRange)
        End If
    End Sub
End Module
