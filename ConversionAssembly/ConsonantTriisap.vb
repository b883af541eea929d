''' <summary>
''' Consonant of the triisap group, mirroring ConsonantMuusikatoan with TRIISAP as its shifter.
''' </summary>
Public Class ConsonantTriisap
    Inherits Consonant

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function getShifter() As Integer
        Return ConsonantShifterSet.TRIISAP
    End Function

    ''' <summary>
    ''' U+200C is returned only with a TRIISAP shifter and a north vowel. A NIKAHIT north vowel also
    ''' needs AA as the east vowel, so NIKAHIT with no east vowel gives an empty string, as does any
    ''' cluster without a north vowel.
    ''' </summary>
    Public Overrides Function getZeroNonJoiner(ByVal vowelBuffer() As KhmerScript, ByVal shifter As KhmerScript) As String
        If shifter IsNot Nothing Then
            If shifter.khmerUnicode = ConsonantShifterSet.TRIISAP Then
                If vowelBuffer(ConversionVowelBufferInfo.NORTH_VOWEL) IsNot Nothing Then
                    If vowelBuffer(ConversionVowelBufferInfo.NORTH_VOWEL).khmerUnicode = VariousSignSet.NIKAHIT Then
                        If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) IsNot Nothing Then
                            If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode <> DependentVowelSignSet.SRAK_AA Then
                                Return ""
                            End If
                        Else
                            Return ""
                        End If
                    End If
                    Return ChrW(&H200C)
                End If
            End If
        End If
        Return ""
    End Function
End Class
