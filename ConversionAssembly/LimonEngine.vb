''' <summary>
''' Converts a string into a Collection of KhmerScript items using an Engine loaded from the given
''' file, with the same structure as KhekEngine. toCSS walks the characters once, and helpers
''' sharing the index by reference either consume following characters or step the index back. There
''' are four differences. Codes above the special-script bound all go to writeSpecialScript, which
''' expands only SRAK_I_TOANDAKHIAT and never looks ahead. There is no ILLEGAL_NYO handling. BA and
''' PO also combine with a following code 12295. After PO plus AA, the raw character that keeps a
''' NYO from being swallowed is ChrW(216).
''' </summary>
Public Class LimonEngine

    Dim eng As Engine
    Public Sub New(ByVal filename As String)
        eng = New Engine(filename)
    End Sub

    ''' <summary>
    ''' Empty input gives an empty Collection. Items come back in input order, with several
    ''' characters sometimes merged into one item.
    ''' </summary>
    Public Function toCSS(ByVal str As String) As Collection
        Dim nxt As Long
        Dim retCollection As Collection = New Collection()
        Dim retVar As KhmerScript
        Dim tempUni As UnicodeWithType

        For nxt = 0 To str.Length - 1

            tempUni = eng.getUnicode(str(nxt))

            ' No code above the bound is excluded here, and none of them triggers a lookahead.
            If ((tempUni.code > SpecialScriptSet.LOW_BOUND)) Then
                writeSpecialScript(tempUni, retCollection)
            ElseIf (tempUni.type = KhmerScriptSet.INDEPENDENT_SCRIPT) Then
                catchIndependentScriptCase(tempUni, retCollection, str, nxt)
            Else
                ' If PO is at 2 and code 12295 is at 3, catchPO6038 leaves nxt at 3 and returns
                ' LYY. Next then moves to 4, and only one item is added.
                retVar = getKhmerScript(catchSpecialCases(tempUni, str, nxt))

                retCollection.Add(retVar)
            End If

        Next
        Return retCollection
    End Function

    ''' <summary>
    ''' YUUKALEAPINTU after a space or tab is written as CAMNU_PII_KUUK. At index 0, or after any
    ''' other character, it takes the ordinary route through catchSpecialCases and getKhmerScript,
    ''' as other independent-script codes do.
    ''' </summary>
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        Dim prevUni As UnicodeWithType
        Dim khmerCode As UnicodeWithType

        If (khmerUni.code = VariousSignSet.YUUKALEAPINTU) Then

            If (i - 1 >= 0) Then
                prevUni = eng.getUnicode(str(i - 1))

                ' The empty branches mean the previous character is blank, so they fall through to
                ' the CAMNU_PII_KUUK add. Only the Else jumps to the ordinary path.
                If ((prevUni.code = 32) Or (str(i - 1) = Chr(32))) Then
                ElseIf (str(i - 1) = Chr(9)) Then
                Else
                    GoTo NotBlank
                End If

                khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))

            Else

' Also entered directly when nxt is 0 and there is no previous character.
NotBlank:
                khmerCode = catchSpecialCases(khmerUni, str, i)
                Dim tempScript As KhmerScript = getKhmerScript(khmerCode)

                khmerArray.Add(tempScript)

            End If
        Else

            khmerCode = catchSpecialCases(khmerUni, str, i)
            Dim tempScript As KhmerScript = getKhmerScript(khmerCode)

            khmerArray.Add(tempScript)
        End If

    End Sub

    ''' <summary>
    ''' Only SRAK_I_TOANDAKHIAT is split, into the SRAK_I north vowel and the TOANDAKHIAT sign.
    ''' Other codes become one SpecialScript.
    ''' </summary>
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection)
        Select Case khmerUni.code
            Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
                khmerArray.Add(New NorthVowel(DependentVowelSignSet.SRAK_I))
                khmerArray.Add(New VariousSign(VariousSignSet.TOANDAKHIAT))
            Case Else
                khmerArray.Add(New SpecialScript(khmerUni.code))
        End Select
    End Sub

    ''' <summary>
    ''' QU, BA and PO are the only codes that can begin a combination here. The rest return
    ''' unchanged with i untouched.
    ''' </summary>
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Select Case khmerUni.code
            Case IndependentVowelSet.QU
                Return catchQU6055(khmerUni, str, i)
            Case ConsonantSet.BA
                Return catchBA6036(khmerUni, str, i)
            Case ConsonantSet.PO
                Return catchPO6038(khmerUni, str, i)
            Case Else
                Return khmerUni
        End Select
    End Function

    ''' <summary>
    ''' A following TRIISAP merges with QU into QUK and stays consumed. Otherwise i steps back and
    ''' QU is returned.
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
    ''' A subscript NYO after BA gives RY and a code 12295 gives RYY, each consuming the next
    ''' character. Anything else restores i and returns BA.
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
                Case 12295
                    Return New UnicodeWithType(IndependentVowelSet.RYY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                Case Else
                    i -= 1
                    Return khmerUni
            End Select
        Else
            Return khmerUni
        End If
    End Function

    ''' <summary>
    ''' Checks, in order, for a subscript NYO (LY), code 12295 (LYY), a subscript THO (QAI) and
    ''' SRAK_AA, each match consuming the next character. No match restores i to PO's position.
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
                Case 12295
                    Return New UnicodeWithType(IndependentVowelSet.LYY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                Case ConsonantSet.THO
                    If (nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                        Return New UnicodeWithType(IndependentVowelSet.QAI, KhmerScriptSet.INDEPENDENT_SCRIPT)
                    Else
                        i -= 1
                        Return khmerUni
                    End If
                ' With PO at p and AA at p + 1: if NIKAHIT is at p + 2 and a vowel or an east or
                ' south subscript is at p + 3, i is left at p + 1 and PO with AA becomes one NYO
                ' muusikatoan. Without that fourth character, i returns to p.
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
                                        ' Undo the three reads, back to p.
                                        i -= 3
                                        Return khmerUni
                                    End If
                                Else
                                    i -= 2
                                    Return khmerUni
                                End If

                            Case Else
                                If ((next2Uni.type = KhmerScriptSet.EAST_SUBSCRIPT) _
                                    Or (next2Uni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) _
                                    Or (next2Uni.type = KhmerScriptSet.EAST_VOWEL) _
                                    Or (next2Uni.type = KhmerScriptSet.SOUTH_VOWEL) _
                                    Or (next2Uni.type = KhmerScriptSet.NORTH_VOWEL)) Then

                                    ' A mark mapped to code NYO is swallowed too, leaving i at p +
                                    ' 2, unless it is the raw ChrW(216). Other matches go back to
                                    ' p + 1.
                                    If (next2Uni.code = ConsonantSet.NYO) Then
                                        If (str(i) = ChrW(216)) Then
                                            i -= 1
                                        End If
                                    Else
                                        i -= 1
                                    End If
                                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                                Else
                                    ' No match after AA, so go back to p.
                                    i -= 2
                                    Return khmerUni
                                End If
                        End Select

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
    ''' Maps the type tag to its KhmerScript subclass. An unlisted type yields Nothing, which is
    ''' added to the collection like any other item.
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
