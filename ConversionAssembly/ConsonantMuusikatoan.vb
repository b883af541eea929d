''' <summary>
''' Consonant of the muusikatoan group; its overrides report MUUSIKATOAN as its shifter and decide
''' when a zero-width non-joiner follows it.
''' </summary>
Public Class ConsonantMuusikatoan
    Inherits Consonant

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function getShifter() As Integer
        Return ConsonantShifterSet.MUUSIKATOAN
    End Function

    ''' <summary>
    ''' Returns U+200C only when the cluster's shifter is MUUSIKATOAN and a north vowel is present.
    ''' A NIKAHIT north vowel also needs AA as the east vowel, so NIKAHIT alone, or with another
    ''' east vowel, gives an empty string.
    ''' </summary>
    Public Overrides Function getZeroNonJoiner(ByVal vowelBuffer() As KhmerScript, ByVal shifter As KhmerScript) As String
        If shifter IsNot Nothing Then
            If shifter.khmerUnicode = ConsonantShifterSet.MUUSIKATOAN Then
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
