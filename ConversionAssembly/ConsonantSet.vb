''' <summary>
''' Holds the Unicode code points of the Khmer consonants, U+1780 to U+17A2, as shared fields, and
''' sorts a code into one of two consonant groups.
''' </summary>
Public Class ConsonantSet

    'Consonant Constant Variables
    Public Shared KA As Integer = &H1780
    Public Shared KHA As Integer = &H1781
    Public Shared KO As Integer = &H1782
    Public Shared KHO As Integer = &H1783
    Public Shared NGO As Integer = &H1784
    Public Shared CA As Integer = &H1785
    Public Shared CHA As Integer = &H1786
    Public Shared CO As Integer = &H1787
    Public Shared CHO As Integer = &H1788
    Public Shared NYO As Integer = &H1789
    Public Shared DA As Integer = &H178A
    Public Shared TTHA As Integer = &H178B
    Public Shared DO_ As Integer = &H178C
    Public Shared TTHO As Integer = &H178D
    Public Shared NNO As Integer = &H178E
    Public Shared TA As Integer = &H178F
    Public Shared THA As Integer = &H1790
    Public Shared TO_ As Integer = &H1791
    Public Shared THO As Integer = &H1792
    Public Shared NO As Integer = &H1793
    Public Shared BA As Integer = &H1794
    Public Shared PHA As Integer = &H1795
    Public Shared PO As Integer = &H1796
    Public Shared PHO As Integer = &H1797
    Public Shared MO As Integer = &H1798
    Public Shared YO As Integer = &H1799
    Public Shared RO As Integer = &H179A
    Public Shared LO As Integer = &H179B
    Public Shared VO_ As Integer = &H179C
    Public Shared SHA As Integer = &H179D
    Public Shared SSO As Integer = &H179E
    Public Shared SA As Integer = &H179F
    Public Shared HA As Integer = &H17A0
    Public Shared LA As Integer = &H17A1
    Public Shared QA As Integer = &H17A2

    ''' <summary>
    ''' Returns CONSONANT_TRIISAP for SA, HA and QA, CONSONANT_MUUSIKATOAN for NGO, NYO, NO, BA, MO,
    ''' YO, RO, LO and VO_, and 0 for any other code, whether a consonant or not. E.g. &amp;H1794
    ''' (BA) gives CONSONANT_MUUSIKATOAN, while &amp;H1780 (KA) gives 0.
    ''' </summary>
    Public Shared Function identifyConsonantGroup(ByVal uni As Integer) As Byte
        Dim ret As Byte = 0
        Select Case uni
            Case SA
                ret = KhmerScriptSet.CONSONANT_TRIISAP
            Case HA
                ret = KhmerScriptSet.CONSONANT_TRIISAP
            Case QA
                ret = KhmerScriptSet.CONSONANT_TRIISAP
            Case NGO
                ret = KhmerScriptSet.CONSONANT_MUUSIKATOAN
            Case NYO
                ret = KhmerScriptSet.CONSONANT_MUUSIKATOAN
            Case NO
                ret = KhmerScriptSet.CONSONANT_MUUSIKATOAN
            Case BA
                ret = KhmerScriptSet.CONSONANT_MUUSIKATOAN
            Case MO
                ret = KhmerScriptSet.CONSONANT_MUUSIKATOAN
            Case YO
                ret = KhmerScriptSet.CONSONANT_MUUSIKATOAN
            Case RO
                ret = KhmerScriptSet.CONSONANT_MUUSIKATOAN
            Case LO
                ret = KhmerScriptSet.CONSONANT_MUUSIKATOAN
            Case VO_
                ret = KhmerScriptSet.CONSONANT_MUUSIKATOAN
            ' 0 marks a code that belongs to neither group.
            Case Else
                ret = 0
        End Select

        Return ret
    End Function
End Class
