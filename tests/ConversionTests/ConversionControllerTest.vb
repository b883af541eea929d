Imports ConversionAssembly

''' <summary>
''' Converts through ConversionController as the programs do, with the shipped data files.
''' </summary>
Public Class ConversionControllerTest
    ''' <summary>
    ''' One controller is shared by every test in the class. It is built through NewController so
    ''' the working directory is set before the constructor runs.
    ''' </summary>
    Private Shared ReadOnly cc As ConversionController = NewController()

    Private Shared Function NewController() As ConversionController
        ' The current directory is pointed at the test output folder before construction, so any
        ' relative path the controller resolves while it is being built starts from there.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Return New ConversionController()
    End Function

    Private Shared Function Convert(text As String, font As String) As String
        ' Text and font name are wrapped in a FormatString, and only the converted sentence is
        ' returned, so these tests compare plain strings and ignore the font of the result.
        Return cc.toUnicode(New FormatString(text, font)).sentence
    End Function

    <Theory>
    <InlineData("éf¶ExqñaMkMeNIt", "ថ្ងៃខែឆ្នាំកំណើត")>
    <InlineData("PsþútagGMBIBaküfa Exµr", "ភស្តុតាងអំពីពាក្យថា ខ្មែរ")>
    <InlineData("´", "ខ្ញុំ")>
    <InlineData("[", "ឱ្យ")>
    <InlineData("B£", "ឭ")>
    <InlineData("b¤", "ឬ")>
    <InlineData("sBaØa", "សញ្ញា")>
    Public Sub LimonText(legacy As String, unicode As String)
        Assert.Equal(unicode, Convert(legacy, "Limon S1"))
    End Sub

    <Theory>
    <InlineData("éf¶ExqñaMkMeNIt", "ថ្ងៃខែឆ្នាំកំណើត")>
    <InlineData("á", "បា")>
    Public Sub ABCText(legacy As String, unicode As String)
        Assert.Equal(unicode, Convert(legacy, "ABC-TEXT-05"))
    End Sub

    <Theory>
    <InlineData("Exµr.ya", "ខ្មែរ យា")>
    <InlineData("Exµr ya", "ខ្មែរ" & ChrW(&H200B) & "យា")>
    Public Sub ABCZeroSpaceText(legacy As String, unicode As String)
        ' The expected values show two things about this font: a legacy "." comes out as an
        ' ordinary space, and a legacy space comes out as U+200B, a zero-width space.
        Assert.Equal(unicode, Convert(legacy, "ABC-TEXT-05A"))
    End Sub

    <Theory>
    <InlineData("«f©Exq~aMkMeNIt", "ថ្ងៃខែឆ្នាំកំណើត")>
    <InlineData("kS", "កាំ")>
    Public Sub KhekText(legacy As String, unicode As String)
        Assert.Equal(unicode, Convert(legacy, "Khek Anlongvill"))
    End Sub

    <Theory>
    <InlineData("ekA", "កៅ")>
    <InlineData("eka", "កោ")>
    <InlineData("ekI", "កើ")>
    <InlineData("eko", "កៀ")>
    <InlineData("ERk", "ក្រែ")>
    Public Sub WestVowelCombinesWithWhatFollowsTheConsonant(legacy As String, unicode As String)
        ' The expected values show the vowel written before the consonant joining with the mark
        ' that follows the consonant into one vowel, as "ekA" gives "កៅ" while "eka" gives "កោ".
        Assert.Equal(unicode, Convert(legacy, "Limon S1"))
    End Sub

    <Theory>
    <InlineData("sIu", "ស៊ី")>
    <InlineData("bIu", "ប៉ី")>
    <InlineData("baMu", "ប៉ាំ")>
    <InlineData("bMu", "បុំ")>
    Public Sub SrakUUnderANorthVowelBecomesTheImplicitShifter(legacy As String, unicode As String)
        Assert.Equal(unicode, Convert(legacy, "Limon S1"))
    End Sub

    <Theory>
    <InlineData("b:I", "ប៉" & ChrW(&H200C) & "ី")>
    <InlineData("b:aM", "ប៉" & ChrW(&H200C) & "ាំ")>
    <InlineData("b:M", "ប៉ំ")>
    Public Sub ShifterBeforeANorthVowelTakesAZeroWidthNonJoiner(legacy As String, unicode As String)
        ' The zero-width non-joiner U+200C goes between the shifter and a following vowel above. A
        ' bare "M" sign follows the shifter directly, as "b:M" shows.
        Assert.Equal(unicode, Convert(legacy, "Limon S1"))
    End Sub

    <Theory>
    <InlineData("]‘", "ឨ", "Limon S1")>
    <InlineData("BaMg", "ពាំង", "Limon S1")>
    <InlineData("k ³", "ក ៖", "Limon S1")>
    <InlineData("sJïa", "សញ្ញា", "Khek Anlongvill")>
    <InlineData("Óß", "ឨ", "Khek Anlongvill")>
    <InlineData("BaMg", "ពាំង", "Khek Anlongvill")>
    Public Sub LookaheadMergesOnlyWhatItMatches(legacy As String, unicode As String, font As String)
        ' Each font is checked with its own cases of partial lookahead. "BaMg" passes in both
        ' Limon and Khek, and the space in "k ³" survives the lookahead.
        Assert.Equal(unicode, Convert(legacy, font))
    End Sub

    <Fact>
    Public Sub UnknownFontComesBackUnchanged()
        Dim input As New FormatString("éf¶", "Arial")
        ' Assert.Same requires the very same FormatString instance back for a font with no table,
        ' not an equal copy.
        Assert.Same(input, cc.toUnicode(input))
    End Sub
End Class
