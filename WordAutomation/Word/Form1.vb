' Converts a Word document whose text is set in a fixed list of legacy fonts into a copy that uses
' Unicode fonts, driving Word through COM. The Convert click attaches to a running Word or starts
' one, saves the source under the target path, and hands that copy to wordautomation.
' wordautomation walks comments, footnotes, the first section's header and footer, floating
' shapes, inline shapes and hyperlinks, then the main text, and finally refreshes tables of
' contents. For each font in the table built by the constructor, each matching run gets its text
' passed through strconvert and its font switched and size scaled. The shared skip flag, polled
' with Application.DoEvents inside most loops, lets a second click on the same button stop the run
' part way.
Option Explicit On

Imports System.IO
Imports ConversionAssembly
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' Holds one conversion at a time: the Word application and document, the font table and the stop
''' flag are fields shared by every handler and routine below.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Builds the font table as three parallel arrays: slot i pairs the legacy font FN(i) with its
    ''' target ChFN(i) and the factor Newsize(i) that scales the point size. For example, a 20-pt
    ''' run in "Limon S1" becomes "Khmer Kep" at 10 pt (20 × 0.5). ConvertDoc visits the slots in
    ''' index order.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        skip = False
        ' strconvert reuses this one controller for every call. The catch in wordautomation and
        ' Form1_Closed release it, so a conversion needs a new form after that.
        cc = New ConversionController
        ' These entries must stay in step with the Select Case in fontsearch, because the
        ' superscript, subscript and inline-shape paths consult that list rather than these
        ' arrays. Both array declarations end at 143, so a new entry also means raising both
        ' bounds.
        FN(0) = "Limon F1" : ChFN(0) = "Khmer Mool" : Newsize(0) = 0.5
        FN(1) = "Limon F2" : ChFN(1) = "Khmer Mool" : Newsize(1) = 0.5
        FN(2) = "Limon F3" : ChFN(2) = "Khmer Mool" : Newsize(2) = 0.5
        FN(3) = "Limon F4" : ChFN(3) = "Khmer Mool" : Newsize(3) = 0.5
        FN(4) = "Limon F5" : ChFN(4) = "Khmer Mool" : Newsize(4) = 0.5
        FN(5) = "Limon F6" : ChFN(5) = "Khmer Mool" : Newsize(5) = 0.5
        FN(6) = "Limon F7" : ChFN(6) = "Khmer Mool" : Newsize(6) = 0.5
        FN(7) = "Limon F8" : ChFN(7) = "Khmer Mool" : Newsize(7) = 0.5
        FN(8) = "Limon R1" : ChFN(8) = "Khmer Mool" : Newsize(8) = 0.5
        FN(9) = "Limon R2" : ChFN(9) = "Khmer Mool" : Newsize(9) = 0.5
        FN(10) = "Limon R3" : ChFN(10) = "Khmer Mool" : Newsize(10) = 0.5
        FN(11) = "Limon R4" : ChFN(11) = "Khmer Mool" : Newsize(11) = 0.5
        FN(12) = "Limon R5" : ChFN(12) = "Khmer Mool" : Newsize(12) = 0.5
        FN(13) = "Limon S1" : ChFN(13) = "Khmer Kep" : Newsize(13) = 0.5
        FN(14) = "Limon S2" : ChFN(14) = "Khmer Kep" : Newsize(14) = 0.5
        FN(15) = "Limon S3" : ChFN(15) = "Khmer Kep" : Newsize(15) = 0.5
        FN(16) = "Limon S4" : ChFN(16) = "Khmer Kep" : Newsize(16) = 0.5
        FN(17) = "Limon S5" : ChFN(17) = "Khmer Kep" : Newsize(17) = 0.5
        FN(18) = "Limon S6" : ChFN(18) = "Khmer Kep" : Newsize(18) = 0.5
        FN(19) = "Limon S7" : ChFN(19) = "Khmer Kep" : Newsize(19) = 0.5
        ' The ABC group uses a factor of 0.6: a 15-pt run comes out at 9 pt.
        FN(20) = "ABC-FANCY-01A" : ChFN(20) = "Khmer Mool" : Newsize(20) = 0.6
        FN(21) = "ABC-FANCY-02A" : ChFN(21) = "Khmer Mool" : Newsize(21) = 0.6
        FN(22) = "ABC-FANCY-03A" : ChFN(22) = "Khmer Mool" : Newsize(22) = 0.6
        FN(23) = "ABC-FANCY-04A" : ChFN(23) = "Khmer Mool" : Newsize(23) = 0.6
        FN(24) = "ABC-FANCY-05A" : ChFN(24) = "Khmer Mool" : Newsize(24) = 0.6
        FN(25) = "ABC-FANCY-06A" : ChFN(25) = "Khmer Mool" : Newsize(25) = 0.6
        FN(26) = "ABC-FANCY-07A" : ChFN(26) = "Khmer Mool" : Newsize(26) = 0.6
        FN(27) = "ABC-FANCY-08A" : ChFN(27) = "Khmer Mool" : Newsize(27) = 0.6
        FN(28) = "ABC-FANCY-09A" : ChFN(28) = "Khmer Mool" : Newsize(28) = 0.6
        FN(29) = "ABC-FANCY-10A" : ChFN(29) = "Khmer Mool" : Newsize(29) = 0.6
        FN(30) = "ABC-HEAD-01A" : ChFN(30) = "Khmer Mool" : Newsize(30) = 0.6
        FN(31) = "ABC-HEAD-02A" : ChFN(31) = "Khmer Mool" : Newsize(31) = 0.6
        FN(32) = "ABC-HEAD-03A" : ChFN(32) = "Khmer Mool" : Newsize(32) = 0.6
        FN(33) = "ABC-HEAD-04A" : ChFN(33) = "Khmer Mool" : Newsize(33) = 0.6
        FN(34) = "ABC-HEAD-05A" : ChFN(34) = "Khmer Mool" : Newsize(34) = 0.6
        FN(35) = "ABC-HEAD-06A" : ChFN(35) = "Khmer Mool" : Newsize(35) = 0.6
        FN(36) = "ABC-HEAD-07A" : ChFN(36) = "Khmer Mool" : Newsize(36) = 0.6
        FN(37) = "ABC-HEAD-08A" : ChFN(37) = "Khmer Mool" : Newsize(37) = 0.6
        FN(38) = "ABC-TEXT-01A" : ChFN(38) = "Khmer Kep" : Newsize(38) = 0.6
        FN(39) = "ABC-TEXT-02A" : ChFN(39) = "Khmer Kep" : Newsize(39) = 0.6
        FN(40) = "ABC-TEXT-03A" : ChFN(40) = "Khmer Kep" : Newsize(40) = 0.6
        FN(41) = "ABC-TEXT-04A" : ChFN(41) = "Khmer Kep" : Newsize(41) = 0.6
        FN(42) = "ABC-TEXT-05A" : ChFN(42) = "Khmer Kep" : Newsize(42) = 0.6
        FN(43) = "ABC-TEXT-06A" : ChFN(43) = "Khmer Kep" : Newsize(43) = 0.6
        FN(44) = "ABC-TEXT-07A" : ChFN(44) = "Khmer Kep" : Newsize(44) = 0.6
        FN(45) = "ABC-TEXT-08A" : ChFN(45) = "Khmer Kep" : Newsize(45) = 0.6
        FN(46) = "ABC-TEXT-09A" : ChFN(46) = "Khmer Kep" : Newsize(46) = 0.6
        FN(47) = "ABC-TEXT-10A" : ChFN(47) = "Khmer Kep" : Newsize(47) = 0.6
        FN(48) = "ABC-TEXT-11A" : ChFN(48) = "Khmer Kep" : Newsize(48) = 0.6
        FN(49) = "ABC-TEXT-12A" : ChFN(49) = "Khmer Kep" : Newsize(49) = 0.6
        FN(50) = "ABC-TEXT-13A" : ChFN(50) = "Khmer Kep" : Newsize(50) = 0.6
        FN(51) = "ABC-TEXT-14A" : ChFN(51) = "Khmer Kep" : Newsize(51) = 0.6
        FN(52) = "ABC-TEXT-15A" : ChFN(52) = "Khmer Kep" : Newsize(52) = 0.6
        FN(53) = "ABC-FANCY-01" : ChFN(53) = "Khmer Mool" : Newsize(53) = 0.6
        FN(54) = "ABC-FANCY-02" : ChFN(54) = "Khmer Mool" : Newsize(54) = 0.6
        FN(55) = "ABC-FANCY-03" : ChFN(55) = "Khmer Mool" : Newsize(55) = 0.6
        FN(56) = "ABC-FANCY-04" : ChFN(56) = "Khmer Mool" : Newsize(56) = 0.6
        FN(57) = "ABC-FANCY-05" : ChFN(57) = "Khmer Mool" : Newsize(57) = 0.6
        FN(58) = "ABC-FANCY-07" : ChFN(58) = "Khmer Mool" : Newsize(58) = 0.6
        FN(59) = "ABC-FANCY-09" : ChFN(59) = "Khmer Mool" : Newsize(59) = 0.6
        FN(60) = "ABC-FANCY-1" : ChFN(60) = "Khmer Mool" : Newsize(60) = 0.6
        FN(61) = "ABC-FANCY-10" : ChFN(61) = "Khmer Mool" : Newsize(61) = 0.6
        FN(62) = "ABC-FANCY-11" : ChFN(62) = "Khmer Mool" : Newsize(62) = 0.6
        FN(63) = "ABC-FANCY-12" : ChFN(63) = "Khmer Mool" : Newsize(63) = 0.6
        FN(64) = "ABC-FANCY-13" : ChFN(64) = "Khmer Mool" : Newsize(64) = 0.6
        FN(65) = "ABC-FANCY-14" : ChFN(65) = "Khmer Mool" : Newsize(65) = 0.6
        FN(66) = "ABC-FANCY-2" : ChFN(66) = "Khmer Mool" : Newsize(66) = 0.6
        FN(67) = "ABC-FANCY-3" : ChFN(67) = "Khmer Mool" : Newsize(67) = 0.6
        FN(68) = "ABC-FANCY-4" : ChFN(68) = "Khmer Mool" : Newsize(68) = 0.6
        FN(69) = "ABC-FANCY-5" : ChFN(69) = "Khmer Mool" : Newsize(69) = 0.6
        FN(70) = "ABC-FANCY-6" : ChFN(70) = "Khmer Mool" : Newsize(70) = 0.6
        FN(71) = "ABC-FANCY-7" : ChFN(71) = "Khmer Mool" : Newsize(71) = 0.6
        FN(72) = "ABC-FANCY-9" : ChFN(72) = "Khmer Mool" : Newsize(72) = 0.6
        FN(73) = "ABCFANCYFIVE" : ChFN(73) = "Khmer Mool" : Newsize(73) = 0.6
        FN(74) = "ABCFANCYFOUR" : ChFN(74) = "Khmer Mool" : Newsize(74) = 0.6
        FN(75) = "ABCFANCYONE" : ChFN(75) = "Khmer Mool" : Newsize(75) = 0.6
        FN(76) = "ABCFANCYSEVEN" : ChFN(76) = "Khmer Mool" : Newsize(76) = 0.6
        FN(77) = "ABCFANCYSIX" : ChFN(77) = "Khmer Mool" : Newsize(77) = 0.6
        FN(78) = "ABCFANCYTHREE" : ChFN(78) = "Khmer Mool" : Newsize(78) = 0.6
        FN(79) = "ABCFANCYTWO" : ChFN(79) = "Khmer Mool" : Newsize(79) = 0.6
        FN(80) = "ABC-HEAD-01" : ChFN(80) = "Khmer Mool" : Newsize(80) = 0.6
        FN(81) = "ABC-HEAD-02" : ChFN(81) = "Khmer Mool" : Newsize(81) = 0.6
        FN(82) = "ABC-HEAD-03" : ChFN(82) = "Khmer Mool" : Newsize(82) = 0.6
        FN(83) = "ABC-HEAD-04" : ChFN(83) = "Khmer Mool" : Newsize(83) = 0.6
        FN(84) = "ABC-HEAD-05" : ChFN(84) = "Khmer Mool" : Newsize(84) = 0.6
        FN(85) = "ABC-HEAD-06" : ChFN(85) = "Khmer Mool" : Newsize(85) = 0.6
        FN(86) = "ABC-HEAD-07" : ChFN(86) = "Khmer Mool" : Newsize(86) = 0.6
        FN(87) = "ABC-HEAD-08" : ChFN(87) = "Khmer Mool" : Newsize(87) = 0.6
        FN(88) = "ABC-HEAD-1" : ChFN(88) = "Khmer Mool" : Newsize(88) = 0.6
        FN(89) = "ABC-HEAD-2" : ChFN(89) = "Khmer Mool" : Newsize(89) = 0.6
        FN(90) = "ABC-HEAD-3" : ChFN(90) = "Khmer Mool" : Newsize(90) = 0.6
        FN(91) = "ABC-HEAD-5" : ChFN(91) = "Khmer Mool" : Newsize(91) = 0.6
        FN(92) = "ABC-HEAD-6" : ChFN(92) = "Khmer Mool" : Newsize(92) = 0.6
        FN(93) = "ABCHEADFIVE" : ChFN(93) = "Khmer Mool" : Newsize(93) = 0.6
        FN(94) = "ABCHEADFOUR" : ChFN(94) = "Khmer Mool" : Newsize(94) = 0.6
        FN(95) = "ABCHEADONE" : ChFN(95) = "Khmer Mool" : Newsize(95) = 0.6
        FN(96) = "ABC-HEAD-ONE" : ChFN(96) = "Khmer Mool" : Newsize(96) = 0.6
        FN(97) = "ABC-HEAD-SIX" : ChFN(97) = "Khmer Mool" : Newsize(97) = 0.6
        FN(98) = "ABCHEADTHREE" : ChFN(98) = "Khmer Mool" : Newsize(98) = 0.6
        FN(99) = "ABCHEADTWO" : ChFN(99) = "Khmer Mool" : Newsize(99) = 0.6
        FN(100) = "ABC-TEXT-01" : ChFN(100) = "Khmer Kep" : Newsize(100) = 0.6
        FN(101) = "ABC-TEXT-02" : ChFN(101) = "Khmer Kep" : Newsize(101) = 0.6
        FN(102) = "ABC-TEXT-03" : ChFN(102) = "Khmer Kep" : Newsize(102) = 0.6
        FN(103) = "ABC-TEXT-04" : ChFN(103) = "Khmer Kep" : Newsize(103) = 0.6
        FN(104) = "ABC-TEXT-05" : ChFN(104) = "Khmer Kep" : Newsize(104) = 0.6
        FN(105) = "ABC-TEXT-06" : ChFN(105) = "Khmer Kep" : Newsize(105) = 0.6
        FN(106) = "ABC-TEXT-07" : ChFN(106) = "Khmer Kep" : Newsize(106) = 0.6
        FN(107) = "ABC-TEXT-08" : ChFN(107) = "Khmer Kep" : Newsize(107) = 0.6
        FN(108) = "ABC-TEXT-09" : ChFN(108) = "Khmer Kep" : Newsize(108) = 0.6
        FN(109) = "ABC-TEXT-1" : ChFN(109) = "Khmer Kep" : Newsize(109) = 0.6
        FN(110) = "ABC-TEXT-10" : ChFN(110) = "Khmer Kep" : Newsize(110) = 0.6
        FN(111) = "ABC-TEXT-11" : ChFN(111) = "Khmer Kep" : Newsize(111) = 0.6
        FN(112) = "ABC-TEXT-12" : ChFN(112) = "Khmer Kep" : Newsize(112) = 0.6
        FN(113) = "ABC-TEXT-13" : ChFN(113) = "Khmer Kep" : Newsize(113) = 0.6
        FN(114) = "ABC-TEXT-14" : ChFN(114) = "Khmer Kep" : Newsize(114) = 0.6
        FN(115) = "ABC-TEXT-15" : ChFN(115) = "Khmer Kep" : Newsize(115) = 0.6
        FN(116) = "ABC-TEXT-16" : ChFN(116) = "Khmer Kep" : Newsize(116) = 0.6
        FN(117) = "ABC-TEXT-17" : ChFN(117) = "Khmer Kep" : Newsize(117) = 0.6
        FN(118) = "ABC-TEXT-18" : ChFN(118) = "Khmer Kep" : Newsize(118) = 0.6
        FN(119) = "ABC-TEXT-19" : ChFN(119) = "Khmer Kep" : Newsize(119) = 0.6
        FN(120) = "ABC-TEXT-21" : ChFN(120) = "Khmer Kep" : Newsize(120) = 0.6
        FN(121) = "ABC-TEXT-23" : ChFN(121) = "Khmer Kep" : Newsize(121) = 0.6
        FN(122) = "ABC-TEXT-24" : ChFN(122) = "Khmer Kep" : Newsize(122) = 0.6
        FN(123) = "ABC-TEXT-3" : ChFN(123) = "Khmer Kep" : Newsize(123) = 0.6
        FN(124) = "ABCTEXTFIVE" : ChFN(124) = "Khmer Kep" : Newsize(124) = 0.6
        FN(125) = "ABCTEXTFOUR" : ChFN(125) = "Khmer Kep" : Newsize(125) = 0.6
        FN(126) = "ABCTEXTONE" : ChFN(126) = "Khmer Kep" : Newsize(126) = 0.6
        FN(127) = "ABCTEXTSEVEN" : ChFN(127) = "Khmer Kep" : Newsize(127) = 0.6
        FN(128) = "ABCTEXTSIX" : ChFN(128) = "Khmer Kep" : Newsize(128) = 0.6
        FN(129) = "ABCTEXTTHREE" : ChFN(129) = "Khmer Kep" : Newsize(129) = 0.6
        FN(130) = "ABC-TEXT-TWELVE" : ChFN(130) = "Khmer Kep" : Newsize(130) = 0.6
        FN(131) = "ABCTEXTTWO" : ChFN(131) = "Khmer Kep" : Newsize(131) = 0.6
        ' The Khek group uses a factor of 1, so only the font changes and the size is kept: a
        ' 14-pt run stays 14 pt.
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
    ''' OFName is the path Word is asked to open when the source document is not already open.
    ''' SFName is filled from the save dialog, but the conversion itself reads txtSaveAs.Text.
    ''' </summary>
    Dim OFName, SFName As String
    ''' <summary>
    ''' Set by btnConvert_Click and set back to Nothing when the run ends. hyperlink and
    ''' Form1_Closed read these fields directly rather than taking a parameter.
    ''' </summary>
    Dim wapp As Word.Application
    Dim wdoc As Word.Document
    ''' <summary>
    ''' The find routines take a parameter of the same name, which hides this field inside them.
    ''' </summary>
    Dim wrng As Word.Range
    ''' <summary>
    ''' Stop flag. It is cleared at the start of each Convert click and set by the Stop click or by
    ''' closing the form. The loops read it after DoEvents has given that click a chance to run.
    ''' </summary>
    Dim skip As Boolean
    Dim cc As ConversionController = Nothing
    ''' <summary>
    ''' One request object reused by strconvert, which overwrites both of its fields on every call.
    ''' </summary>
    Dim fs As New FormatString("", "")
    Dim output As FormatString
    ''' <summary>
    ''' Bounds of 143 give 144 slots, 0 to 143. UBound(FN) sets both the loop range and the progress
    ''' bar maximum in ConvertDoc.
    ''' </summary>
    Dim FN(143), ChFN(143) As String
    Dim Newsize(143) As Double
    ''' <summary>
    ''' Written only by fontsearch and read by ILshapeSearch, so they hold the values for the last
    ''' name that fontsearch matched.
    ''' </summary>
    Dim Unicodefont As String
    Dim UnicodeSize As Double

    ''' <summary>
    ''' Runs the stages in a fixed order: comments, footnotes, header and footer, shapes, inline
    ''' shapes, hyperlink padding, the main text, then table-of-contents refresh. The parameter
    ''' hides the wdoc field, but hyperlink reads the field, so the two must refer to the same
    ''' document. btnConvert_Click ensures this. An exception in any stage shows a message and then
    ''' ends the whole application through End.
    ''' </summary>
    Public Sub wordautomation(ByVal wdoc As Word.Document)
        Dim i As Integer
        If skip = False Then
            Try
                ' Each stage resets the progress bar and names itself in lblPart, because every
                ' ConvertDoc call drives the bar again from zero.
                PBar.Value = 0
                lblPart.Text = "Comments..."
                CommentSearch(wdoc)
                lblFont.Text = ""
                PBar.Value = 0
                lblPart.Text = "FootNotes..."
                FootNoteSearch(wdoc)
                HFSearch(wdoc)
                PBar.Value = 0
                lblPart.Text = "Shapes..."
                ShapeSearch(wdoc)
                lblFont.Text = ""
                PBar.Value = 0
                lblPart.Text = "Inline Shapes..."
                ILshapeSearch(wdoc)
                lblFont.Text = ""
                PBar.Value = 0
                lblPart.Text = "Documents..."
                ' Runs before the main text is converted and works on the form's wdoc field, not
                ' on the parameter.
                hyperlink()

                ' Content is the main story only. Comments, footnotes and headers were converted
                ' above because they are separate stories that this range does not cover.
                ConvertDoc(wdoc.Content)

                ' Tables of contents are rebuilt after the text changes, so their entries pick up
                ' the converted heading text and the page numbers that shift once font sizes
                ' change.
                If wdoc.TablesOfContents.Count >= 1 Then
                    With wdoc
                        For i = 1 To .TablesOfContents.Count
                            .TablesOfContents(i).Update()
                            .TablesOfContents(i).UpdatePageNumbers()
                        Next
                    End With
                End If

                wdoc.Envelope.Vertical = wdoc.Envelope.Vertical
                lblFont.Text = ""
                lblPart.Text = "Completed."

            Catch ex As Exception
                ' This handler releases every COM reference it holds, forces a collection and then
                ' ends the process, so the user must start the program again.
                MsgBox("Active document is closed or crupted," & vbCrLf & "Please try again.", MsgBoxStyle.Critical)
                wapp = Nothing
                wdoc = Nothing
                wrng = Nothing
                fs = Nothing
                cc = Nothing
                output = Nothing
                GC.Collect()
                End
            End Try

            ' skip is True here only if the Stop click ran during one of the DoEvents calls. The
            ' source box then gets the save path, so a second run continues on the partly
            ' converted copy.
            If skip Then
                MsgBox("Conversion aborted.", MsgBoxStyle.Exclamation)
                txtBrowse.Text = txtSaveAs.Text
            Else
                ' After a finished run both boxes are cleared, so the next run needs a new Browse.
                txtBrowse.Text = ""
                txtSaveAs.Text = ""
                MsgBox("Conversion completed.", MsgBoxStyle.Information)
            End If
        End If
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        ' The first filter entry limits the dialog to .doc files; the second admits the other
        ' Word-readable types listed.
        OFD.Filter = "Word Document(*.doc)|*.doc|All Word Document(*.doc;*.dot;*.html;*.htm;*.url;*.rtf;*.mht;*.mhtml;*.xml)|*.doc;*.dot;*.html;*.htm;*.url;*.rtf;*.mht;*.mhtml;*.xml"
        OFD.ShowDialog()
        OFName = OFD.FileName
        ' An empty FileName exits before either text box is changed.
        If OFName = "" Then Exit Sub
        txtBrowse.Text = OFName
        ' The default target inserts "(Unicode)" before the last dot: C:\docs\report.doc becomes
        ' C:\docs\report(Unicode).doc. A path with no dot gives LastIndexOf -1, and Insert then
        ' throws.
        txtSaveAs.Text = txtBrowse.Text.Insert(txtBrowse.Text.LastIndexOf("."), "(Unicode)")

    End Sub

    Private Sub btnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click


        SFD.Filter = "Word Document(*.doc)|*.doc|All Word Document(*.doc;*.dot;*.html;*.htm;*.url;*.rtf;*.mht;*.mhtml;*.xml)|*.doc;*.dot;*.html;*.htm;*.url;*.rtf;*.mht;*.mhtml;*.xml"
        SFD.ShowDialog()
        ' A blank name keeps the current target path. Otherwise the chosen path replaces it.
        If Not (Len(Trim(SFD.FileName)) = 0) Then
            SFName = SFD.FileName
            txtSaveAs.Text = SFName
        End If

    End Sub

    ''' <summary>
    ''' The button caption doubles as the state. "Convert to Unicode" starts a run, and "Stop
    ''' Conversion Process" asks the running loops to stop. Because of DoEvents, the second click
    ''' runs while the first handler is still inside wordautomation.
    ''' </summary>
    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click

        If btnConvert.Text = "Convert to Unicode" Then
            ' Cleared here so that a stop requested in an earlier run does not end this one at its
            ' first check.
            skip = False


            ' Both paths must be non-blank before any Word object is touched.
            If Len(Trim(txtBrowse.Text)) = 0 Then
                btnBrowse.Focus()
                MsgBox("There is no document to convert," & vbCrLf & "Please browse the document to convert", MsgBoxStyle.Exclamation)
                btnConvert.Text = "Convert to Unicode"
                Exit Sub
            End If

            If Len(Trim(txtSaveAs.Text)) = 0 Then
                btnSaveAs.Focus()
                MsgBox("PLease select the path to save the converted document.", MsgBoxStyle.Exclamation)
                btnConvert.Text = "Convert to Unicode"
                Exit Sub
            End If


            ' Answering No clears the target and leaves. The buttons are still enabled because
            ' they are only disabled further down.
            If File.Exists(txtSaveAs.Text) Then
                If MsgBox("The file [" + txtSaveAs.Text + "] is already exits" + vbCrLf + "Do you want to overwrite?", MsgBoxStyle.YesNo + MsgBoxStyle.Information) = vbNo Then

                    txtSaveAs.Text = ""
                    Exit Sub
                End If
            End If

            ' From this point the same button means Stop. Browse and Save As are disabled so that
            ' neither path can change while a run is in progress.
            btnConvert.Text = "Stop Conversion Process"
            btnBrowse.Enabled = False
            btnSaveAs.Enabled = False

            Try

                ' GetObject with no path attaches to a Word that is already running. If none is
                ' running it throws, and the Catch below starts a new instance.
                wapp = CType(GetObject(, "word.application"), Word.Application)
                ' With several documents open, the one whose FullName equals the browsed path
                ' exactly is activated and taken as wdoc.
                If wapp.Documents.Count > 1 Then
                    Dim wdocx As Word.Document
                    For Each wdocx In wapp.Documents
                        If txtBrowse.Text = wdocx.FullName Then
                            wdocx.Activate()
                            wdoc = wapp.ActiveDocument
                        Else
                        End If
                    Next
                    ' None of them is the browsed document: it is opened, as below.
                    If wdoc Is Nothing Then wdoc = wapp.Documents.Open(OFName)

                Else
                    ' With one document open, it is used if it is the browsed file. A document
                    ' that has never been saved has an empty Path, and in that case OFName also
                    ' takes the browsed text.
                    If txtBrowse.Text = wapp.ActiveDocument.FullName Then
                        If Len(wapp.ActiveDocument.Path) = 0 Then OFName = txtBrowse.Text : wdoc = wapp.ActiveDocument Else wdoc = wapp.ActiveDocument
                    Else
                        ' Any other file is opened from OFName.
                        wdoc = wapp.Documents.Open(OFName)
                    End If

                End If
            Catch ex As Exception
                ' VB compares Nothing with a string as if it were "", so this test also fails for
                ' an empty OFName. A new Word instance is started only when there is a path to
                ' open.
                If Not (OFName = Nothing) Then
                    wapp = New Word.Application
                    wdoc = wapp.Documents.Open(OFName)
                End If

            End Try

            ' Any open document already at the target path is closed first, because Word cannot
            ' save over a file it has open. After SaveAs, wdoc refers to the copy at the target
            ' path, so everything below changes the copy and leaves the source file as it is on
            ' disk.
            Try

                Dim doc As Word.Document
                For Each doc In wapp.Documents
                    If txtSaveAs.Text = doc.FullName Then
                        ' The cast to _Document selects the Close method, since Document also
                        ' exposes a Close event with the same name.
                        CType(doc, Word._Document).Close()
                        Exit For
                    End If
                Next
                wdoc.SaveAs(txtSaveAs.Text)
            Catch ex As Exception
                ' When SaveAs fails, the user may choose to convert the existing target file
                ' instead. It is opened, saved in place with no passwords and AddToRecentFiles
                ' True, and OFName follows it. Answering No restores the buttons and ends the
                ' click.
                If MsgBox("The file:" & txtSaveAs.Text & " already exists." & vbCr & "Do you want to Overwrite?", vbYesNo + vbExclamation) = vbYes Then
                    wdoc = wapp.Documents.Open(txtSaveAs.Text)
                    wdoc.SaveAs(txtSaveAs.Text, , False, "", True, "", False, False, False, False, False)
                    OFName = txtSaveAs.Text
                Else
                    btnConvert.Text = "Convert to Unicode"
                    btnBrowse.Enabled = True
                    btnSaveAs.Enabled = True
                    Exit Sub
                End If

            End Try


            Try
                ' Alerts are turned off before the conversion so that Word does not stop the loops
                ' with its own prompts.
                wapp.DisplayAlerts = Word.WdAlertLevel.wdAlertsNone

                ' wordautomation returns when every stage has finished or skip has stopped it.
                ' Either way the result is shown and saved.
                wordautomation(wdoc)

                If wapp.Visible = False Then wapp.Visible = True
                wdoc.Save()

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
            ' The UI is reset whether or not the run succeeded, after the Catch above reports a failure.
            btnConvert.Text = "Convert to Unicode"
            ' Every Word reference is dropped so that the next click attaches again from the
            ' start.
            btnBrowse.Enabled = True
            btnSaveAs.Enabled = True
            wapp = Nothing
            wdoc = Nothing
            wrng = Nothing
            GC.Collect()

        ElseIf btnConvert.Text = "Stop Conversion Process" Then

            ' This branch runs nested inside the first click's handler, from one of its DoEvents
            ' calls. It sets skip and saves what has been converted so far. The loops see the flag
            ' at their next check and unwind to wordautomation, which reports the stop.
            btnConvert.Text = "Convert to Unicode"
            skip = True
            wdoc.Save()
        End If
        ' Reached by both branches, including early exits from validation only if they fall
        ' through; the Exit Sub paths above skip it.
        PBar.Value = 0
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' At start-up, if Word is running with an active document, both boxes are filled from it.
        ' A document with unsaved changes is refused with a message instead. With no Word or no
        ' document, the exception is swallowed and the boxes stay empty.
        Try
            wapp = CType(GetObject(, "word.application"), Word.Application)
            wdoc = wapp.ActiveDocument
            If wdoc.Saved = False Then
                MsgBox("The active document [" + wdoc.FullName + "]" + vbCrLf + "is not saved." + vbCrLf + "Please save your document before converting.", MsgBoxStyle.Information)
                txtBrowse.Text = ""
                txtSaveAs.Text = ""
                ' txtSaveAs.Text was just cleared, so OFName becomes empty.
                OFName = txtSaveAs.Text
            Else
                txtBrowse.Text = wdoc.FullName
                ' The same "(Unicode)" naming rule as in btnBrowse_Click.
                txtSaveAs.Text = txtBrowse.Text.Insert(txtBrowse.Text.LastIndexOf("."), "(Unicode)")
                OFName = txtBrowse.Text
            End If

        Catch ex As Exception

        End Try

        ' The references are released at once, so btnConvert_Click must acquire Word again for
        ' itself.
        wapp = Nothing
        wdoc = Nothing
        GC.Collect()

    End Sub

    ''' <summary>
    ''' Runs all 144 table entries over one range or story, passed late-bound as Object. It is
    ''' called for the main text and for each comment, footnote, header and footer. For each font,
    ''' the superscript and subscript passes run before the general pass. With On Error Resume Next
    ''' a failing statement is skipped and the loop carries on with the next font.
    ''' </summary>
    Public Sub ConvertDoc(ByVal wdoc As Object)
        On Error Resume Next
        Dim i As Integer

        ' The maximum is 143 while the loop makes 144 increments. ProgressBar.Increment clamps at
        ' Maximum, so the last step leaves the bar full.
        PBar.Maximum = UBound(FN)
        PBar.Value = 0

        For i = 0 To UBound(FN)
            If skip = True Then Exit For

            PBar.Increment(1)
            Application.DoEvents()
            lblFont.Text = "Font name: " + FN(i)

            SuperScript(wdoc, FN(i), ChFN(i), Newsize(i))
            SubScript(wdoc, FN(i), ChFN(i), Newsize(i))

            FindingConvert(wdoc, FN(i), ChFN(i), Newsize(i))

        Next
    End Sub

    ''' <summary>
    ''' Last-match guard for FindingConvert: the start and end of the previous hit. Both are reset
    ''' to 0 when the routine exits.
    ''' </summary>
    Dim stpoint As Long
    Dim endpoint As Long
    ''' <summary>
    ''' Find.Execute moves the Range it belongs to onto each match. The Range here is the caller's
    ''' own object, so after this routine it spans the last match rather than the whole story. Each
    ''' pass searches for empty text with the format flag on and the font name set to strfont,
    ''' wrapping around the story. The loop ends when nothing is found, when a hit repeats the
    ''' previous one, when the hit already has the target font, or when skip is set.
    ''' </summary>
    Public Sub FindingConvert(ByVal wrng As Object, ByVal strfont As String, ByVal ChangeToFont As String, ByVal ChangeToSize As Double)
        On Error Resume Next

        Dim f As Object

        f = wrng.Find
        Do
            If skip = True Then Exit Do
            Application.DoEvents()

            ' ClearFormatting runs before the criteria are set again, because the same Find object
            ' carries settings over from one iteration to the next.
            f.ClearFormatting()
            f.Font.Name = strfont
            f.format = True
            f.Wrap = Word.WdFindWrap.wdFindContinue
            f.Execute(findtext:="", forward:=True)

            If f.Found = True Then
                ' Because the search wraps, a run that could not be changed would be found again
                ' and again. Matching the last hit's bounds ends the loop instead.
                If stpoint = wrng.start And endpoint = wrng.end Then Exit Do

                If wrng.font.name = ChangeToFont Then Exit Do

                stpoint = wrng.Start : endpoint = wrng.End
                wdoc.Range().SetRange(stpoint, endpoint)

                If wrng.Text IsNot Nothing Then
                    ' A hit that is only a paragraph mark or a single space gets the new font and
                    ' scaled size but no text conversion. For example, a 24-pt mark in "Limon F1"
                    ' becomes "Khmer Mool" at 12 pt.
                    If wrng.text = Chr(13) Or wrng.text = " " Then
                        wrng.Font.Name = ChangeToFont
                        wrng.Font.size = (wrng.Font.size) * ChangeToSize
                        wrng.Font.sizeBi = wrng.Font.size
                    Else

                        ' A trailing paragraph mark is given the new font and size on its own, and
                        ' the range is then shortened by one character. This keeps the mark out of
                        ' strconvert and out of the rescaling below. For example, a hit at 100–121
                        ' with its mark at 120 becomes 100–120.
                        Dim lastChar As Word.Range = wrng.Characters.Last
                        If lastChar.Text = vbCr Then
                            If wdoc.Range().Text IsNot Nothing Then
                                lastChar.Font.Name = ChangeToFont
                                wrng.Characters.Last.Font.SizeBi = wrng.Font.sizeBi * ChangeToSize
                                wrng.Characters.Last.Font.Size = wrng.Font.size * ChangeToSize
                                wrng.SetRange(stpoint, endpoint - 1)
                            End If
                        End If

                        ' Word reports an empty font name when a range holds more than one font.
                        ' Such a range is left unchanged by this pass.
                        If wrng.font.name <> "" Then
                            wrng.FormattedText.ParagraphFormat.Alignment = wrng.FormattedText.ParagraphFormat.Alignment

                            With wrng.Font

                                .Bold = .Bold
                                .Italic = .Italic
                                .Underline = .Underline
                                .Color = .Color

                            End With

                            Application.DoEvents()
                            wrng.Font.Name = ChangeToFont

                            ' The size comes from the first character only. The branch that falls
                            ' back to 12 pt is taken when Word reports 9999999, the value it uses
                            ' for an undefined size.
                            If CSng(wrng.Characters(1).Font.sizebi) = 9999999 Then
                                wrng.Font.Size = 12
                                wrng.Font.SizeBi = 12
                            Else

                                ' The first character's size times the factor is applied to the
                                ' whole range, so mixed sizes end up uniform. For example, 16 pt ×
                                ' 0.6 gives 9.6 pt for every character.
                                wrng.Font.Size = wrng.Characters(1).Font.size * ChangeToSize
                                wrng.Font.SizeBi = wrng.Font.Size
                            End If

                            ' The text is converted last and with strfont, the legacy name,
                            ' because the range's own font name has already been switched above.
                            ' Assigning Text replaces the range's content.
                            wrng.Text = strconvert(wrng.Text, strfont)

                        End If

                    End If

                End If

            End If
        Loop While f.Found = True

        ' The guard is reset so that the next font, or the next call, does not stop at its first
        ' hit by matching a stale range.
        f = Nothing
        stpoint = 0
        endpoint = 0

    End Sub

    ''' <summary>
    ''' Works on the form's wdoc field, not on a parameter. For each hyperlink, then for each table
    ''' of contents, it inserts a space at the start and end positions of its range and sets a
    ''' one-character range at each edge to "Khmer Kep". Unlike most loops here, it does not check
    ''' skip.
    ''' </summary>
    Public Sub hyperlink()
        Dim i As Integer
        If wdoc.Hyperlinks.Count <> 0 Then
            Dim link As Word.Hyperlink
            For Each link In wdoc.Hyperlinks
                ' Writing Text to a collapsed range (start equal to end) inserts the space at that
                ' position.
                wdoc.Range(link.Range.Start, link.Range.Start).Text = " "

                wdoc.Range(link.Range.Start, link.Range.Start + 1).Font.Name = "Khmer Kep"

                wdoc.Range(link.Range.End, link.Range.End).Text = " "

                wdoc.Range(link.Range.End - 1, link.Range.End).Font.Name = "Khmer Kep"

            Next
        End If

        If wdoc.TablesOfContents.Count >= 1 Then
            For i = 1 To wdoc.TablesOfContents.Count
                ' Tables of contents are reached by index from 1 to Count. The same
                ' insert-and-format steps as for hyperlinks are applied at the start and end of
                ' each table's range.
                wdoc.Range(wdoc.TablesOfContents(i).Range.Start, wdoc.TablesOfContents(i).Range.Start).Text = " "
                wdoc.Range(wdoc.TablesOfContents(i).Range.Start, wdoc.TablesOfContents(i).Range.Start + 1).Font.Name = "Khmer Kep"

                wdoc.Range(wdoc.TablesOfContents(i).Range.End, wdoc.TablesOfContents(i).Range.End).Text = " "
                wdoc.Range(wdoc.TablesOfContents(i).Range.End - 1, wdoc.TablesOfContents(i).Range.End).Font.Name = "Khmer Kep"
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Converts superscript runs in strfont. Find is given both the font name and Superscript =
    ''' True, so ordinary text in that font is left for FindingConvert. Only runs that fontsearch
    ''' recognises are converted. The new size uses ChangeToSize from the table rather than the
    ''' UnicodeSize that fontsearch sets. Unlike FindingConvert, it does no special handling of a
    ''' trailing paragraph mark.
    ''' </summary>
    Public Sub SuperScript(ByVal wrng As Object, ByVal strfont As String, ByVal ChangeToFont As String, ByVal ChangeToSize As Double)
        On Error Resume Next

        Dim f As Object

        f = wrng.Find
        Do
            If skip = True Then Exit Do
            Application.DoEvents()

            f.ClearFormatting()

            f.format = True
            f.font.Superscript = True
            f.Font.Name = strfont
            f.Wrap = Word.WdFindWrap.wdFindContinue

            f.Execute(findtext:="", forward:=True)

            f.format = False

            ' The same wrap-around protection as in FindingConvert, using this routine's own pair
            ' of bounds.
            If f.Found = True Then

                ' This uses its own superStart and superEnd guard, separate from FindingConvert's,
                ' so the passes do not stop one another.
                If superStart = wrng.start And superEnd = wrng.end Then Exit Do

                If wrng.font.name = ChangeToFont Then Exit Do

                superStart = wrng.Start : superEnd = wrng.End
                wrng.SetRange(superStart, superEnd)

                ' A mixed-font range has an empty name and fails this check, so only runs in a
                ' single listed font are converted.
                If fontsearch(wrng, True) = True Then
                    Application.DoEvents()

                    If wrng.Text IsNot Nothing Then

                        ' strconvert is given wrng.font.name, which still names the legacy font
                        ' only until the next line changes it, so these two lines cannot swap
                        ' places.
                        wrng.Text = strconvert(wrng.Text, wrng.font.name)
                        wrng.Font.Name = ChangeToFont
                        ' For example, a 10-pt superscript in "Limon S3" becomes 5-pt "Khmer Kep"
                        ' (10 × 0.5), with SizeBi set to the same value.
                        wrng.Font.size = (wrng.Font.size) * ChangeToSize
                        wrng.Font.sizebi = wrng.Font.size

                    End If
                End If
            End If

        Loop While f.Found = True

        ' The bounds are reset so that the next font's pass starts without a remembered match.
        f = Nothing
        superStart = 0
        superEnd = 0

    End Sub

    ''' <summary>
    ''' These are the last-match guards for SubScript (subStart, subEnd) and SuperScript
    ''' (superStart, superEnd). Each is reset to 0 when its routine exits.
    ''' </summary>
    Dim subStart As Long
    Dim subEnd As Long
    Dim superStart As Long
    Dim superEnd As Long

    ''' <summary>
    ''' Subscript counterpart of SuperScript. The steps are the same in the same order.
    ''' </summary>
    Public Sub SubScript(ByVal wrng As Object, ByVal strfont As String, ByVal ChangeToFont As String, ByVal ChangeToSize As Double)
        On Error Resume Next

        Dim f As Object

        f = wrng.Find
        Do
            If skip = True Then Exit Do
            Application.DoEvents()

            f.ClearFormatting()

            f.format = True

            f.Font.Name = strfont
            f.Font.Subscript = True

            ' Wrap is wdFindAsk here, whereas SuperScript uses wdFindContinue.
            f.Wrap = Word.WdFindWrap.wdFindAsk
            f.Execute(findtext:="", forward:=True)
            f.format = False

            If f.Found = True Then
                ' Stops a repeated hit the same way SuperScript does, using subStart and subEnd.
                If subStart = wrng.start And subEnd = wrng.end Then Exit Do

                If wrng.font.name = ChangeToFont Then Exit Do

                subStart = wrng.Start : subEnd = wrng.End
                wrng.SetRange(subStart, subEnd)

                ' The same fontsearch check as in SuperScript: only a single listed font passes.
                If fontsearch(wrng, True) = True Then
                    Application.DoEvents()

                    If wrng.Text IsNot Nothing Then

                        ' As in SuperScript, the text is converted before the font is renamed.
                        wrng.Text = strconvert(wrng.Text, wrng.font.name)
                        wrng.Font.Name = ChangeToFont
                        wrng.Font.size = (wrng.Font.size) * ChangeToSize
                        ' For example, a 12-pt subscript in "ABC-TEXT-05" becomes 7.2-pt "Khmer
                        ' Kep" (12 × 0.6).
                        wrng.font.SizeBi = wrng.Font.size
                    End If
                End If
            End If
        Loop While f.Found = True

        f = Nothing
        subStart = 0
        subEnd = 0
    End Sub

    ''' <summary>
    ''' Walks the main document's floating shapes, numbering them in lblPart and handing each one to
    ''' ShapeConvert. With On Error Resume Next, a shape that raises an error does not stop the
    ''' loop. The count starts again at 0 on every call.
    ''' </summary>
    Public Sub ShapeSearch(ByVal wdoc As Word.Document)
        On Error Resume Next

        Dim shape As Object
        Dim count As Integer

        If wdoc.Shapes.Count >= 1 Then
            Application.DoEvents()

            For Each shape In wdoc.Shapes
                Application.DoEvents()

                If skip = True Then Exit For

                count = count + 1
                lblPart.Text = "Shape " & count & "..."
                ShapeConvert(shape)
            Next

        End If

    End Sub

    ''' <summary>
    ''' For each comment, its reference mark is set to "Khmer Kep" and its range goes through the
    ''' full ConvertDoc pass. The progress bar therefore restarts once per comment. skip is checked
    ''' only on entry, but ConvertDoc leaves its own loop as soon as the flag is set.
    ''' </summary>
    Public Sub CommentSearch(ByRef wdoc As Word.Document)
        On Error Resume Next
        If skip = False Then

            If wdoc.Comments.Count >= 1 Then
                Dim countc As Integer
                For countc = 1 To wdoc.Comments.Count
                    Application.DoEvents()

                    wdoc.Comments(countc).Reference.Font.Name = "Khmer Kep"
                    ConvertDoc(wdoc.Comments(countc).Range)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each footnote with text, its reference mark is set to "Khmer Kep" at 12 pt, the two
    ''' characters just before its text are also set to "Khmer Kep", and the text goes through
    ''' ConvertDoc.
    ''' </summary>
    Public Sub FootNoteSearch(ByRef wdoc As Word.Document)
        On Error Resume Next
        If skip = False Then

            If wdoc.Footnotes.Count >= 1 Then
                Dim countf As Integer
                Dim fr As Word.Range

                For countf = 1 To wdoc.Footnotes.Count

                    Application.DoEvents()

                    ' Length is used as a Boolean, so 0 is False and a footnote with empty text is
                    ' skipped.
                    If wdoc.Footnotes(countf).Range.Text.Length Then
                        wdoc.Footnotes(countf).Reference.Font.Name = "Khmer Kep"

                        wdoc.Footnotes(countf).Reference.Font.Size = 12

                        ' fr starts as a Range over the footnote text and is then moved to the two
                        ' characters before it. For example, text starting at 500 gives the range
                        ' 498–500.
                        fr = wdoc.Footnotes(countf).Range
                        fr.Start = wdoc.Footnotes(countf).Range.Start - 2
                        fr.End = fr.Start + 2
                        fr.Font.Name = "Khmer Kep"
                        ConvertDoc(wdoc.Footnotes(countf).Range)
                    End If

                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles only the first section, and only Item(1) of its Headers and Footers (the primary
    ''' header and footer). Other sections and other header or footer kinds are not converted.
    ''' </summary>
    Public Sub HFSearch(ByRef wdoc As Word.Document)
        On Error Resume Next

        Dim fot, hdr As Object

        fot = wdoc.Sections(1).Footers.Item(1)
        hdr = wdoc.Sections(1).Headers.Item(1)

        If skip = False Then
            'Header
            If hdr.Exists = True Then
                ' A length of 1 or less means the header holds nothing but its own paragraph mark,
                ' so it is skipped.
                If hdr.Range.Text.Length > 1 Then
                    PBar.Value = 0
                    lblPart.Text = "Header..."
                    ConvertDoc(hdr.Range)
                    lblFont.Text = ""
                End If
            End If

            'Footer
            If fot.Exists = True Then
                ' The same rule for the footer. lblPart is also cleared afterwards because the
                ' footer is the last part this routine handles.
                If fot.Range.Text.length > 1 Then
                    PBar.Value = 0
                    lblPart.Text = "Footer..."
                    ConvertDoc(fot.Range)
                    lblFont.Text = ""
                    lblPart.Text = ""
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True when the font name is one of the legacy fonts, and sets Unicodefont and
    ''' UnicodeSize to match. An unknown name, or the empty name of a mixed-font range, returns
    ''' False and leaves both fields as they were. isRange True reads a Range's Font.Name, and
    ''' False reads a TextEffect's FontName.
    ''' </summary>
    Public Function fontsearch(ByVal run As Object, ByVal isRange As Boolean) As Boolean
        ' If reading the name fails, strfont stays empty. No Case matches it, so the function
        ' returns its default, False.
        On Error Resume Next
        Application.DoEvents()
        Dim strfont As String
        If isRange = True Then strfont = run.Font.Name Else strfont = run.fontname

        ' Select Case runs only the first matching Case. The Cases appear in a different order
        ' from the constructor's arrays, but each gives the same font and factor as its array
        ' slot. For example, "ABC-HEAD-03" gives "Khmer Mool" and 0.6, just as FN(32) does.
        Select Case strfont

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
            ' ABC names set a factor of 0.6, matching Newsize in the constructor.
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
            ' Khek names set a factor of 1, so ILshapeSearch keeps their size and changes only the
            ' font.
            Case "Khek Anlongvill"
                UnicodeSize = 1
                Unicodefont = "Khmer Kep"
                fontsearch = True
            Case "Khek Samreth"
                UnicodeSize = 1
                Unicodefont = "Khmer Kep"
                fontsearch = True
            Case "Khek Battambang"
                UnicodeSize = 1
                Unicodefont = "Khmer Kep"
                fontsearch = True
            Case "Khek Sangker"
                UnicodeSize = 1
                Unicodefont = "Khmer Kep"
                fontsearch = True
            Case "Khek Huysavy"
                UnicodeSize = 1
                Unicodefont = "Khmer Mool"
                fontsearch = True
            Case "Khek Sattawat"
                UnicodeSize = 1
                Unicodefont = "Khmer Kep"
                fontsearch = True
            Case "Khek Mool"
                UnicodeSize = 1
                Unicodefont = "Khmer Mool"
                fontsearch = True
            Case "Khek Sovannak"
                UnicodeSize = 1
                Unicodefont = "Khmer Kep"
                fontsearch = True
            Case "Khek Riel"
                UnicodeSize = 1
                Unicodefont = "Khmer Kep"
                fontsearch = True
            Case "Khek Vannserey"
                UnicodeSize = 1
                Unicodefont = "Khmer Kep"
                fontsearch = True
            Case "Khek Sambot"
                UnicodeSize = 1
                Unicodefont = "Khmer Kep"
                fontsearch = True
            Case "Khek Wat Sangker"
                UnicodeSize = 1
                Unicodefont = "Khmer Mool"
                fontsearch = True

        End Select

    End Function

    ''' <summary>
    ''' Walks the inline shapes of the object passed in. For each one, the character that holds the
    ''' shape is first set to "Arial". Because the main text is converted after this routine, that
    ''' character is then no longer in a legacy font, and FindingConvert leaves it alone. The text
    ''' effect of a shape whose Type is 3 is converted when fontsearch recognises its font. An
    ''' exception ends the whole loop.
    ''' </summary>
    Public Sub ILshapeSearch(ByVal wdocs As Object)
        Dim ilShape As Word.InlineShape
        Try
            If wdocs.InlineShapes.Count >= 1 Then
                For Each ilShape In wdocs.InlineShapes
                    Application.DoEvents()
                    ilShape.Range.Font.Name = "Arial"

                    ' skip is checked after the font change, so the shape being visited is still
                    ' set to "Arial" even when a stop has been requested.
                    If skip = True Then Exit For

                    Select Case ilShape.Type

                        Case 3
                            If fontsearch(ilShape.TextEffect, False) = True Then
                                Application.DoEvents()

                                ' The text is converted using the effect's current, legacy font
                                ' name, and only then is the name replaced. The size uses
                                ' UnicodeSize from the fontsearch call just above: for example, 36
                                ' pt × 0.6 gives 21.6 pt.
                                ilShape.TextEffect.Text = strconvert(ilShape.TextEffect.Text, ilShape.TextEffect.FontName)
                                ilShape.TextEffect.FontName = Unicodefont
                                ilShape.TextEffect.FontSize = ilShape.TextEffect.FontSize * UnicodeSize

                                ilShape.Range.Font.Name = "Arial"
                            End If


                    End Select
                Next
            End If
        Catch ex As Exception
            ' The shape that was being processed when the error occurred still gets the "Arial"
            ' setting.
            ilShape.Range.Font.Name = "Arial"

        End Try
    End Sub

    ''' <summary>
    ''' Loads the shared fs with the text and font name, passes it to cc.toUnicode, and returns the
    ''' sentence of the result. Callers pass the legacy font name, so they must call this before
    ''' they switch the range's font. The DoEvents call gives a pending Stop click a chance to run
    ''' between conversions.
    ''' </summary>
    Public Function strconvert(ByVal str As String, ByVal fontname As String) As String
        On Error Resume Next

        ' fs is reused across calls, so both fields are set afresh every time and nothing carries
        ' over from the previous text.
        fs.fontName = fontname
        fs.sentence = str

        Application.DoEvents()
        ' A failed conversion gives the text back as it was, not an earlier call's output.
        output = fs
        output = cc.toUnicode(fs)


        Return output.sentence

    End Function

    ''' <summary>
    ''' When no stop was requested, closing the form sets skip (so any loop still running leaves at
    ''' its next check), saves and closes wdoc, quits Word if no documents remain open, and ends the
    ''' process. After a finished run wdoc is Nothing, so the first call throws and the empty Catch
    ''' ends the handler without closing anything.
    ''' </summary>
    Private Sub Form1_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        Try
            If skip = False Then
                skip = True
                wdoc.Save()
                CType(wdoc, Word._Document).Close()
                ' The cast to _Application selects the Quit method, since Application also exposes
                ' a Quit event with the same name.
                If wapp.Documents.Count = 0 Then CType(wapp, Word._Application).Quit()
                wapp = Nothing
                wdoc = Nothing
                wrng = Nothing
                GC.Collect()
                End
            End If
        Catch ex As Exception

        End Try


    End Sub

End Class
