' Buffers a west dependent vowel in the WEST_VOWEL slot, then rebuilds the combined vowel string
' from the WEST, NORTH, EAST and SOUTH slots. With state -1, render accepts without checks. Other
' states consult terminatorGraph and slot occupancy, and acceptance sets currentState to WV.
' combineWith is only meaningful once those slots have been filled.
Option Strict On
Option Explicit On
Public Class WestVowel
    Inherits DependentVowel
    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        If currentState = -1 Then
            vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) = Me
            currentState = TerminatorGraphInfo.WV
            Return index + 1
        Else
            ' A WV edge missing from currentState, or a second west vowel, returns index unchanged
            ' without consuming the item.
            If Me.isTerminator(terminatorGraph, currentState) Then Return index
            If vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) Is Nothing Then
                vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) = Me
                currentState = TerminatorGraphInfo.WV
                Return index + 1
            Else
                Return index
            End If
        End If
    End Function
    ''' <summary>
    ''' Precondition: the WEST_VOWEL slot must be non-null, because its khmerUnicode is read without
    ''' a check. Any west vowel other than SRAK_E yields an empty string.
    ''' </summary>
    Public Function combineWith(ByRef vowelBuffer() As KhmerScript) As String
        Dim result As String = ""
        If vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL).khmerUnicode = DependentVowelSignSet.SRAK_E Then
            ' The combination depends the east vowel
            If (vowelBuffer(ConversionVowelBufferInfo.NORTH_VOWEL) IsNot Nothing) AndAlso (vowelBuffer(ConversionVowelBufferInfo.NORTH_VOWEL).khmerUnicode = DependentVowelSignSet.SRAK_II) Then
                result = ChrW(DependentVowelSignSet.SRAK_OE)
                If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) IsNot Nothing Then
                    result += ChrW(vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode)
                End If
                If vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) IsNot Nothing Then
                    result += ChrW(vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL).khmerUnicode)
                End If
            Else
                ' Without an east vowel (and with no north SRAK_II) the result is empty.
                If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) IsNot Nothing Then
                    ' Only four east vowels combine: SRAK_AA becomes SRAK_OO and the others keep
                    ' their own code. So SRAK_E with east SRAK_AA and nothing else gives the
                    ' single character SRAK_OO. Any other east vowel returns an empty string at
                    ' once, dropping south and north as well.
                    Select Case vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode
                        Case DependentVowelSignSet.SRAK_YA
                            result = ChrW(DependentVowelSignSet.SRAK_YA)
                        Case DependentVowelSignSet.SRAK_IE
                            result = ChrW(DependentVowelSignSet.SRAK_IE)
                        Case DependentVowelSignSet.SRAK_AA
                            result = ChrW(DependentVowelSignSet.SRAK_OO)
                        Case DependentVowelSignSet.SRAK_AU
                            result = ChrW(DependentVowelSignSet.SRAK_AU)
                        Case Else
                            Return ""
                    End Select
                    ' After the mapped east vowel, south is appended before north.
                    If vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) IsNot Nothing Then
                        result += ChrW(vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL).khmerUnicode)
                    End If
                    If vowelBuffer(ConversionVowelBufferInfo.NORTH_VOWEL) IsNot Nothing Then
                        result += ChrW(vowelBuffer(ConversionVowelBufferInfo.NORTH_VOWEL).khmerUnicode)
                    End If
                Else
                    result = ""
                End If
            End If
        Else
            result = ""
        End If

        Return result

    End Function
    ''' <summary>
    ''' True when terminatorGraph has no WV edge from currentState.
    ''' </summary>
    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
        If terminatorGraph(currentState, TerminatorGraphInfo.WV) Then
            Return False
        Else
            Return True
        End If
    End Function
End Class
