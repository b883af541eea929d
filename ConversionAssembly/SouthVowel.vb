''' <summary>
''' Places a dependent vowel in the south slot. With currentState -1 it appends its character and
''' returns index + 1. Otherwise it is accepted only when the graph allows SV after currentState and
''' the south vowel slot of vowelBuffer is empty. It then stores itself, sets currentState to SV and
''' returns index + 1. In any other case it returns index unchanged.
''' </summary>
Public Class SouthVowel
    Inherits DependentVowel

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        Dim rCode As Long = 0


        If (currentState = -1) Then

            output &= ChrW(khmerUnicode)
                rCode = index + 1

                Return rCode
        Else

            If (isTerminator(terminatorGraph, currentState)) Then

                Return index

            Else

                If (vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) Is Nothing) Then

                    vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) = Me
                    rCode = index + 1
                    currentState = TerminatorGraphInfo.SV
                Else
                    rCode = index
                    Return rCode
                End If

            End If

        End If

        Return rCode
    End Function

    ''' <summary>
    ''' Reads column SV for the current state, and a False entry means the vowel must begin a new
    ''' cluster.
    ''' </summary>
    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
        If (terminatorGraph(currentState, TerminatorGraphInfo.SV)) Then
            Return False
        Else
            Return True
        End If
    End Function


End Class
