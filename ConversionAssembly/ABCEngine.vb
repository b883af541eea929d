''' <summary>
''' Turns a string of source characters into an ordered Collection of KhmerScript objects. toCSS
''' walks the string with an index and asks the Engine built from the given file for each
''' character's code and script type. Each character then takes one of three paths: composite glyphs
''' above SpecialScriptSet.LOW_BOUND expand into several objects, independent scripts get a check on
''' the preceding character, and everything else goes through catchSpecialCases. The helpers take
''' the index ByRef and advance it by as many characters as they consume, so merges such as PO plus
''' a subscript THO into QAI skip the merged characters. getKhmerScript finally turns the resolved
''' code/type pair into the matching subclass.
''' </summary>
Public Class ABCEngine
    ''' <summary>
    ''' Lookup shared by every method here; each source character is resolved through its getUnicode
    ''' into a code and a script type.
    ''' </summary>
    Dim eng As Engine
    Sub New(ByVal filename As String)
        eng = New Engine(filename)
    End Sub

    ''' <summary>
    ''' Returns the scripts in source order. Every branch moves i forward by at least one, so the
    ''' loop ends; lookahead branches move it further to swallow the characters they merged.
    ''' </summary>
    Public Function toCSS(ByVal str As String) As Collection
        Dim khmerArray As New Collection, i As Long
        i = 0
        While i < str.Length
            Dim khmerUni As UnicodeWithType = eng.getUnicode(str.Chars(i))
            ' Codes above LOW_BOUND are composite glyphs. writeSpecialScript may already have
            ' stepped i past a following shifter, and the step below moves past the glyph itself.
            If khmerUni.code > SpecialScriptSet.LOW_BOUND Then
                writeSpecialScript(khmerUni, str, i, khmerArray)
                i += 1
            Else
                If khmerUni.type = KhmerScriptSet.INDEPENDENT_SCRIPT Then
                    catchIndependentScriptCase(khmerUni, khmerArray, str, i)
                Else
                    ' catchSpecialCases may replace the code with a merged one and always advances
                    ' i; getKhmerScript then picks the class from the resulting type.
                    Dim uni As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                    Dim curKhmerScript As KhmerScript = getKhmerScript(uni)
                    khmerArray.Add(curKhmerScript)
                End If
            End If
        End While
        ' The Collection is 1-based, so the first script is khmerArray(1).
        Return khmerArray
    End Function

    ''' <summary>
    ''' Expands one composite glyph into separate scripts. For BA_AA at j followed by a TRIISAP
    ''' character at j+1, it adds BA, the TRIISAP shifter and AA, and leaves i at j+1 so toCSS's own
    ''' step lands on j+2.
    ''' </summary>
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long, ByRef khmerArray As Collection)
        Dim nextChar As UnicodeWithType
        Select Case khmerUni.code
            Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
                khmerArray.Add(New NorthVowel(DependentVowelSignSet.SRAK_I))
                khmerArray.Add(New VariousSign(VariousSignSet.TOANDAKHIAT))
            Case SpecialScriptSet.BA_AA
                khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                ' Lookahead only when a next character exists; at the end of the string the
                ' shifter is simply left out.
                If (i + 1) <= (str.Length - 1) Then
                    nextChar = eng.getUnicode(str.Chars(i + 1))
                    ' Either shifter code is accepted, and the new object keeps whichever code was
                    ' found.
                    If nextChar.code = ConsonantShifterSet.MUUSIKATOAN Or nextChar.code = ConsonantShifterSet.TRIISAP Then
                        khmerArray.Add(New ConsonantShifter(nextChar.code))
                        i += 1
                    End If
                End If
                khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))
            ' Same as BA_AA but ends with the AU vowel.
            Case SpecialScriptSet.BA_AU
                khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                If (i + 1) <= (str.Length - 1) Then
                    nextChar = eng.getUnicode(str.Chars(i + 1))
                    If nextChar.code = ConsonantShifterSet.MUUSIKATOAN Or nextChar.code = ConsonantShifterSet.TRIISAP Then
                        khmerArray.Add(New ConsonantShifter(nextChar.code))
                        i += 1
                    End If
                End If
                khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AU))
            ' Any other composite code becomes a single SpecialScript carrying the code unchanged.
            Case Else
                khmerArray.Add(New SpecialScript(khmerUni.code))
        End Select
    End Sub

    ''' <summary>
    ''' Chooses between two readings of an independent script. YUUKALEAPINTU right after a space or
    ''' tab (a character the Engine maps to 32, or a literal space or tab) becomes CAMNU_PII_KUUK.
    ''' At the start of the string or after any other character it goes, like every other
    ''' independent script, through catchSpecialCases.
    ''' </summary>
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        'catch independent script
        Dim uni As UnicodeWithType
        Dim curKhmerScript As KhmerScript

        If khmerUni.Code = VariousSignSet.YUUKALEAPINTU Then
            If (i - 1) >= 0 Then
                Dim preUni As UnicodeWithType = eng.getUnicode(str.Chars(i - 1))
                If preUni.Code = 32 Or str.Chars(i - 1) = " "c Or str.Chars(i - 1) = ControlChars.Tab Then
                    khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                    i += 1
                Else
                    uni = catchSpecialCases(khmerUni, str, i)
                    curKhmerScript = getKhmerScript(uni)
                    khmerArray.Add(curKhmerScript)
                End If
            Else
                uni = catchSpecialCases(khmerUni, str, i)
                curKhmerScript = getKhmerScript(uni)
                khmerArray.Add(curKhmerScript)
            End If
        Else
            uni = catchSpecialCases(khmerUni, str, i)
            curKhmerScript = getKhmerScript(uni)
            khmerArray.Add(curKhmerScript)
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the code to the lookahead handlers for QU, BA and PO, each of which advances i
    ''' by the characters it consumes. Any other code is kept as is and consumes one character.
    ''' </summary>
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Select Case khmerUni.code
            Case IndependentVowelSet.QU
                Return catchSpecialCaseWithQU(khmerUni, str, i)
            Case ConsonantSet.BA
                Return catchSpecialCaseWithBA(khmerUni, str, i)
            Case ConsonantSet.PO
                Return catchSpecialCaseWithPO(khmerUni, str, i)
            Case Else
                i += 1
                Return khmerUni
        End Select
    End Function


    'get khmerScript from unicode
    Private Function getKhmerScript(ByVal kCode As UnicodeWithType) As KhmerScript
        Dim khmerScript As KhmerScript
        ' Maps each script type to its subclass; the code itself is passed through unchanged.
        Select Case kCode.type
            Case KhmerScriptSet.CONSONANT
                khmerScript = New Consonant(kCode.code)
            Case KhmerScriptSet.SPECIAL_SCRIPT
                khmerScript = New SpecialScript(kCode.code)
            Case KhmerScriptSet.INDEPENDENT_SCRIPT
                khmerScript = New IndependentScript(kCode.code)
            Case KhmerScriptSet.CONSONANT_SHIFTER
                khmerScript = New ConsonantShifter(kCode.code)
            Case KhmerScriptSet.WEST_SUBSCRIPT
                khmerScript = New WestSubScript(kCode.code)
            Case KhmerScriptSet.EAST_SUBSCRIPT
                khmerScript = New EastSubscript(kCode.code)
            Case KhmerScriptSet.SOUTH_SUBSCRIPT
                khmerScript = New SouthSubscript(kCode.code)
            Case KhmerScriptSet.WEST_VOWEL
                khmerScript = New WestVowel(kCode.code)
            Case KhmerScriptSet.EAST_VOWEL
                khmerScript = New EastVowel(kCode.code)
            Case KhmerScriptSet.SOUTH_VOWEL
                khmerScript = New SouthVowel(kCode.code)
            Case KhmerScriptSet.NORTH_VOWEL
                khmerScript = New NorthVowel(kCode.code)
            Case KhmerScriptSet.VARIOUS_SIGN
                khmerScript = New VariousSign(kCode.code)
            Case KhmerScriptSet.CONSONANT_TRIISAP
                khmerScript = New ConsonantTriisap(kCode.code)
            Case KhmerScriptSet.CONSONANT_MUUSIKATOAN
                khmerScript = New ConsonantMuusikatoan(kCode.code)
            ' An unrecognised type yields Nothing, which toCSS adds to the collection unchanged.
            Case Else
                khmerScript = Nothing
        End Select
        Return khmerScript
    End Function

    'catch special case for u1796-PO
    Private Function catchSpecialCaseWithPO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextKhmerCode As UnicodeWithType
        ' A lookahead needs a following character; without one PO is kept and one character
        ' consumed.
        If i < (str.Length - 1) Then
            nextKhmerCode = eng.getUnicode(str.Chars(i + 1))
            ' PO followed by a character that the Engine types as a south subscript with THO's
            ' code merges into the independent vowel QAI, consuming both. The same with NYO's code
            ' gives LY.
            If nextKhmerCode.code = ConsonantSet.THO And nextKhmerCode.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                i += 2
                Return New UnicodeWithType(IndependentVowelSet.QAI, KhmerScriptSet.INDEPENDENT_SCRIPT)
            ElseIf nextKhmerCode.code = ConsonantSet.NYO And nextKhmerCode.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                i += 2
                Return New UnicodeWithType(IndependentVowelSet.LY, KhmerScriptSet.INDEPENDENT_SCRIPT)
            ElseIf nextKhmerCode.code = DependentVowelSignSet.SRAK_AA Then
                i += 1
                Return catchSpecialCaseNYO(khmerUni, str, i)
            End If
        End If
        i += 1
        Return khmerUni
    End Function


    'catch special case for NYO 
    Private Function catchSpecialCaseNYO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextKhmerCode As UnicodeWithType
        ' Entered with i on the AA after PO. It returns NYO typed as CONSONANT_MUUSIKATOAN when
        ' the next character is a west or south subscript, an east, south or north vowel, or a
        ' NIKAHIT followed by one of those. Otherwise it returns the PO without moving i.
        If i < (str.Length - 1) Then
            nextKhmerCode = eng.getUnicode(str.Chars(i + 1))
            If nextKhmerCode.type = KhmerScriptSet.WEST_SUBSCRIPT Or nextKhmerCode.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                If nextKhmerCode.code = ConsonantSet.NYO Then
                    ' A subscript with NYO's code that is the literal character J is consumed as
                    ' part of the NYO; any other subscript with that code stays for toCSS to read.
                    ' E.g. PO at 0, AA at 1, J at 2: i enters at 1 and ends at 3.
                    If str.Chars(i + 1) = "J"c Then
                        i += 2
                    Else
                        i += 1
                    End If
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                End If
                ' Any other west or south subscript is left in place: i moves just past the AA.
                i += 1
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
            ElseIf nextKhmerCode.type = KhmerScriptSet.EAST_VOWEL Or nextKhmerCode.type = KhmerScriptSet.SOUTH_VOWEL Or nextKhmerCode.type = KhmerScriptSet.NORTH_VOWEL Then
                i += 1
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
            ElseIf nextKhmerCode.code = VariousSignSet.NIKAHIT Then
                ' Looks past the NIKAHIT, then keeps the NIKAHIT for output: with the AA at k, no
                ' match leaves i at k, and any match, a J that the lookahead took included, leaves
                ' i at k+1.
                Dim nextIndex As Long = i + 1
                Dim uni As UnicodeWithType = catchSpecialCaseNYO(khmerUni, str, nextIndex)
                If i + 1 = nextIndex Then
                    i = nextIndex - 1
                Else
                    i += 1
                End If
                Return uni
            End If
        End If
        ' No match, or the AA is the last character: i stays on the AA.
        Return khmerUni
    End Function

    'catch special case for u1794-BA
    Private Function catchSpecialCaseWithBA(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextKhmerCode As UnicodeWithType
        If i < (str.Length - 1) Then
            nextKhmerCode = eng.getUnicode(str.Chars(i + 1))
            ' BA followed by a south subscript with NYO's code merges into the independent vowel
            ' RY, consuming both; otherwise BA consumes one character.
            If nextKhmerCode.code = ConsonantSet.NYO And nextKhmerCode.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                i += 2
                Return New UnicodeWithType(IndependentVowelSet.RY, KhmerScriptSet.INDEPENDENT_SCRIPT)
            End If
        End If
        i += 1
        Return khmerUni
    End Function

    'catch special case for each sequence contained QU
    Private Function catchSpecialCaseWithQU(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextKhmerCode As UnicodeWithType
        If i < (str.Length - 1) Then
            nextKhmerCode = eng.getUnicode(str.Chars(i + 1))
            ' QU followed by the TRIISAP shifter merges into QUK, consuming both characters.
            If nextKhmerCode.code = ConsonantShifterSet.TRIISAP Then
                i += 2
                Return New UnicodeWithType(IndependentVowelSet.QUK, KhmerScriptSet.INDEPENDENT_SCRIPT)
            End If
        End If
        i += 1
        Return khmerUni
    End Function
End Class
