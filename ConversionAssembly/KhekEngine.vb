''' <summary>
''' Converts a string into a Collection of KhmerScript items. An Engine built from the given file
''' maps each character to a code and a type tag. toCSS walks the string once: codes above the
''' special-script bound go to writeSpecialScript, independent-script codes go to
''' catchIndependentScriptCase, and the rest go through catchSpecialCases and getKhmerScript. The
''' helpers share the loop index by reference. They advance it when they swallow following
''' characters and step it back when a lookahead fails, so Next lands on the first unused character.
''' The Engine field, set once in the constructor, is the only state.
''' </summary>
Public Class KhekEngine

    Dim eng As Engine
    Public Sub New(ByVal filename As String)
        eng = New Engine(filename)
    End Sub

    ''' <summary>
    ''' An empty string yields an empty Collection because the loop never runs. One character can
    ''' add two or three items, and a run of characters can collapse into one item.
    ''' </summary>
    Public Function toCSS(ByVal str As String) As Collection
        Dim ncr As Long
        Dim retCollection As Collection = New Collection()
        Dim retVar As KhmerScript
        Dim tempUni As UnicodeWithType

        For ncr = 0 To str.Length - 1

            tempUni = eng.getUnicode(str(ncr))

            ' ILLEGAL_NYO is kept off the special-script path so it reaches catchSpecialCases
            ' through one of the later branches and is rewritten there by catchIllegalNYO.
            If ((tempUni.code > SpecialScriptSet.LOW_BOUND) And _
                (tempUni.code <> SpecialScriptSet.ILLEGAL_NYO)) Then
                writeSpecialScript(tempUni, str, ncr, retCollection)
            ElseIf (tempUni.type = KhmerScriptSet.INDEPENDENT_SCRIPT) Then
                catchIndependentScriptCase(tempUni, retCollection, str, ncr)
            Else
                ' ncr goes in by reference. If BA is at 3 and a subscript NYO is at 4, catchBA6036
                ' leaves ncr at 4 and returns RY. One item is added, and Next moves to 5, so the
                ' subscript is not added again.
                retVar = getKhmerScript(catchSpecialCases(tempUni, str, ncr))

                retCollection.Add(retVar)

            End If

        Next
        Return retCollection
    End Function

    ''' <summary>
    ''' Expands one combined code into the items it stands for, and codes without an expansion
    ''' become a single SpecialScript. i is by reference only so the BA cases can swallow a
    ''' following shifter.
    ''' </summary>
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long, ByRef khmerArray As Collection)
        Dim nuni As UnicodeWithType
        Select Case khmerUni.code
            Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
                khmerArray.Add(New NorthVowel(DependentVowelSignSet.SRAK_I))
                khmerArray.Add(New VariousSign(VariousSignSet.TOANDAKHIAT))
            Case SpecialScriptSet.BA_AA
                khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                ' The bounds check stops the lookahead at the end of the string, where the result
                ' is just the consonant and the vowel.
                If (i + 1 <= str.Length - 1) Then
                    nuni = eng.getUnicode(str(i + 1))
                    ' A following MUUSIKATOAN or TRIISAP is placed between the consonant and the
                    ' vowel, and i moves past it so toCSS does not emit it again.
                    If (nuni.code = ConsonantShifterSet.MUUSIKATOAN) Or (nuni.code = ConsonantShifterSet.TRIISAP) Then
                        khmerArray.Add(New ConsonantShifter(nuni.code))
                        i += 1
                    End If
                End If
                khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))
            Case SpecialScriptSet.BA_AU
                khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                If (i + 1 <= str.Length - 1) Then
                    nuni = eng.getUnicode(str(i + 1))
                    If (nuni.code = ConsonantShifterSet.MUUSIKATOAN) Or (nuni.code = ConsonantShifterSet.TRIISAP) Then
                        khmerArray.Add(New ConsonantShifter(nuni.code))
                        i += 1
                    End If
                End If
                khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AU))
            ' Splits into the AA east vowel followed by NIKAHIT treated as a north vowel.
            Case SpecialScriptSet.SRAK_AM
                khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))
                khmerArray.Add(New NorthVowel(VariousSignSet.NIKAHIT))
            ' Splits into the AA east vowel followed by REAHMUK as an independent script item.
            Case SpecialScriptSet.SRAK_AA_REAHMUK
                khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))
                khmerArray.Add(New IndependentScript(VariousSignSet.REAHMUK))
            Case Else
                khmerArray.Add(New SpecialScript(khmerUni.code))
        End Select
    End Sub

    ''' <summary>
    ''' YUUKALEAPINTU directly after a space or tab becomes CAMNU_PII_KUUK. At index 0, or after any
    ''' other character, it is handled like other independent-script codes: catchSpecialCases, then
    ''' getKhmerScript.
    ''' </summary>
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        Dim prevUni As UnicodeWithType


        If (khmerUni.code = VariousSignSet.YUUKALEAPINTU) Then
            If (i - 1 >= 0) Then
                prevUni = eng.getUnicode(str(i - 1))

                ' A space is recognised by either the mapped code or the raw character, and a tab
                ' only by the raw character. The empty branches fall through to the CAMNU_PII_KUUK
                ' add.
                If ((prevUni.code = 32) Or (str(i - 1) = Chr(32))) Then
                ElseIf (str(i - 1) = Chr(9)) Then
                Else
                    GoTo NotBlank
                End If

                khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))

            Else

' Reached both when there is no previous character and by the GoTo when the previous character is
' not blank.
NotBlank:
                Dim khmerCode As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                Dim tempScript As KhmerScript = getKhmerScript(khmerCode)

                khmerArray.Add(tempScript)

            End If
        Else

            Dim khmerCode As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
            Dim tempScript As KhmerScript = getKhmerScript(khmerCode)

            khmerArray.Add(tempScript)
        End If
    End Sub

    ''' <summary>
    ''' Routes the codes that can begin a multi-character combination to their lookahead helper, and
    ''' other codes come back unchanged with i untouched. Each helper either returns a new code with
    ''' i on the last character it used, or returns its input with i restored.
    ''' </summary>
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Select Case khmerUni.code
            Case IndependentVowelSet.QU
                Return catchQU6055(khmerUni, str, i)
            Case ConsonantSet.BA
                Return catchBA6036(khmerUni, str, i)
            Case ConsonantSet.PO
                Return catchPO6038(khmerUni, str, i)
            Case SpecialScriptSet.ILLEGAL_NYO
                Return catchIllegalNYO(khmerUni, str, i)
            Case Else
                Return khmerUni
        End Select
    End Function

    Private Function catchIllegalNYO1(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextUni As UnicodeWithType
        If (i < (str.Length - 1)) Then
            i += 1
            nextUni = eng.getUnicode(str(i))
            If Not (nextUni.code = ConsonantSet.NYO And nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                i -= 1
            End If
            Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
        Else
            Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
        End If

    End Function

    ''' <summary>
    ''' Always returns a NYO consonant of MUUSIKATOAN type, and the lookahead only decides whether
    ''' the next character is swallowed. A following subscript NYO is consumed and anything else is
    ''' left for toCSS. A raw ChrW(239) is never consumed, whatever the engine maps it to.
    ''' </summary>
    Private Function catchIllegalNYO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextUni As UnicodeWithType
        If (i < (str.Length - 1)) Then
            i += 1
            nextUni = eng.getUnicode(str(i))
            If str(i) = ChrW(239) Then
                i -= 1
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
            Else
                If Not (nextUni.code = ConsonantSet.NYO And nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                    i -= 1
                End If
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
            End If
        Else
            Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
        End If

    End Function

    ''' <summary>
    ''' QU followed by TRIISAP becomes the single independent vowel QUK, with i left on the shifter
    ''' so the loop skips it. Otherwise i is restored and QU is returned.
    ''' </summary>
    Private Function catchQU6055(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextUni As UnicodeWithType
        If (i < (str.Length - 1)) Then
            i += 1
            nextUni = eng.getUnicode(str(i))
            If (nextUni.code = ConsonantShifterSet.TRIISAP) Then
                Return New UnicodeWithType(IndependentVowelSet.QUK, KhmerScriptSet.INDEPENDENT_SCRIPT)
            Else
                i -= 1
                Return khmerUni
            End If
        Else
            Return khmerUni
        End If

    End Function

    ''' <summary>
    ''' BA followed by a subscript NYO becomes the independent vowel RY, and the subscript is
    ''' consumed. A NYO of another type, any other character, or BA in the last position returns BA
    ''' with i unchanged.
    ''' </summary>
    Private Function catchBA6036(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextUni As UnicodeWithType
        If (i < (str.Length - 1)) Then
            i += 1
            nextUni = eng.getUnicode(str(i))

            Select Case nextUni.code
                Case ConsonantSet.NYO
                    If (nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                        Return New UnicodeWithType(IndependentVowelSet.RY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                    Else
                        i -= 1
                        Return khmerUni
                    End If
                Case Else
                    i -= 1
                    Return khmerUni
            End Select
        Else
            Return khmerUni
        End If
    End Function

    ''' <summary>
    ''' A subscript NYO after PO gives LY and a subscript THO gives QAI, each consuming one
    ''' character. A following SRAK_AA may turn PO and the AA together into a NYO muusikatoan,
    ''' depending on up to two more characters. Failing paths subtract what they added, so i returns
    ''' to PO's position.
    ''' </summary>
    Private Function catchPO6038(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextUni As UnicodeWithType

        If (i < (str.Length - 1)) Then
            i += 1
            nextUni = eng.getUnicode(str(i))

            Select Case nextUni.code
                Case ConsonantSet.NYO
                    If (nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                        Return New UnicodeWithType(IndependentVowelSet.LY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                    Else
                        i -= 1
                        Return khmerUni
                    End If
                Case ConsonantSet.THO
                    If (nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                        Return New UnicodeWithType(IndependentVowelSet.QAI, KhmerScriptSet.INDEPENDENT_SCRIPT)
                    Else
                        i -= 1
                        Return khmerUni
                    End If
                ' With PO at p, i is now p + 1 on the AA. For PO, AA, NIKAHIT and then a vowel or
                ' an east or south subscript, i climbs to p + 3 and drops by 2 to p + 1. PO and AA
                ' become one NYO item and the loop resumes at the NIKAHIT.
                Case DependentVowelSignSet.SRAK_AA
                    If (i < (str.Length - 1)) Then
                        Dim next2Uni As UnicodeWithType
                        Dim next3Uni As UnicodeWithType

                        i += 1
                        next2Uni = eng.getUnicode(str(i))
                        Select Case next2Uni.code
                            Case VariousSignSet.NIKAHIT
                                If (i < (str.Length - 1)) Then
                                    i += 1
                                    next3Uni = eng.getUnicode(str(i))

                                    If ((next3Uni.type = KhmerScriptSet.EAST_SUBSCRIPT) _
                                        Or (next3Uni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) _
                                        Or (next3Uni.type = KhmerScriptSet.EAST_VOWEL) _
                                        Or (next3Uni.type = KhmerScriptSet.SOUTH_VOWEL) _
                                        Or (next3Uni.type = KhmerScriptSet.NORTH_VOWEL)) Then

                                        i -= 2
                                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)

                                    Else
                                        ' Undo all three reads, back to p.
                                        i -= 3
                                        Return khmerUni
                                    End If
                                Else
                                    ' NIKAHIT was the last character, so undo two reads.
                                    i -= 2
                                    Return khmerUni
                                End If

                            Case Else
                                ' Without a NIKAHIT, the character after AA must be an east or
                                ' south subscript or an east, south or north vowel for PO and AA
                                ' to become a NYO muusikatoan.
                                If ((next2Uni.type = KhmerScriptSet.EAST_SUBSCRIPT) _
                                    Or (next2Uni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) _
                                    Or (next2Uni.type = KhmerScriptSet.EAST_VOWEL) _
                                    Or (next2Uni.type = KhmerScriptSet.SOUTH_VOWEL) _
                                    Or (next2Uni.type = KhmerScriptSet.NORTH_VOWEL)) Then

                                    ' A character mapped to code NYO here is swallowed as well,
                                    ' leaving i at p + 2, unless it is the raw ChrW(239). Every
                                    ' other match drops to p + 1 so that mark is processed on its
                                    ' own.
                                    If (next2Uni.code = ConsonantSet.NYO) Then
                                        If (str(i) = ChrW(239)) Then
                                            i -= 1
                                        End If
                                    Else
                                        i -= 1
                                    End If
                                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                                Else
                                    i -= 2
                                    Return khmerUni
                                End If
                        End Select

                    Else
                        ' AA was the last character, so undo the one read.
                        i -= 1
                        Return khmerUni
                    End If
                Case Else
                    i -= 1
                    Return khmerUni
            End Select
        Else
            Return khmerUni
        End If
    End Function

    ''' <summary>
    ''' Builds the KhmerScript subclass matching the type tag and keeps the code as it is. A type
    ''' not listed returns Nothing, which the callers in this class add to the collection as it is.
    ''' </summary>
    Private Function getKhmerScript(ByVal kCode As UnicodeWithType) As KhmerScript
        Select Case kCode.type
            Case KhmerScriptSet.CONSONANT
                Return New Consonant(kCode.code)
            Case KhmerScriptSet.SPECIAL_SCRIPT
                Return New SpecialScript(kCode.code)
            Case KhmerScriptSet.INDEPENDENT_SCRIPT
                Return New IndependentScript(kCode.code)
            Case KhmerScriptSet.CONSONANT_SHIFTER
                Return New ConsonantShifter(kCode.code)
            Case KhmerScriptSet.WEST_SUBSCRIPT
                Return New WestSubScript(kCode.code)
            Case KhmerScriptSet.EAST_SUBSCRIPT
                Return New EastSubscript(kCode.code)
            Case KhmerScriptSet.SOUTH_SUBSCRIPT
                Return New SouthSubscript(kCode.code)
            Case KhmerScriptSet.WEST_VOWEL
                Return New WestVowel(kCode.code)
            Case KhmerScriptSet.EAST_VOWEL
                Return New EastVowel(kCode.code)
            Case KhmerScriptSet.SOUTH_VOWEL
                Return New SouthVowel(kCode.code)
            Case KhmerScriptSet.NORTH_VOWEL
                Return New NorthVowel(kCode.code)
            Case KhmerScriptSet.VARIOUS_SIGN
                Return New VariousSign(kCode.code)
            Case KhmerScriptSet.CONSONANT_MUUSIKATOAN
                Return New ConsonantMuusikatoan(kCode.code)
            Case KhmerScriptSet.CONSONANT_TRIISAP
                Return New ConsonantTriisap(kCode.code)
            Case Else
                Return Nothing
        End Select
    End Function
End Class
