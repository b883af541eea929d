''' <summary>
''' Places a dependent vowel in the north slot. With currentState -1 it appends its character to
''' output and returns index + 1. Otherwise it is taken only if the graph allows NV after
''' currentState and the north vowel slot is empty. It then stores itself there, sets currentState
''' to NV and returns index + 1. In any other case it returns index unchanged.
''' </summary>
Public Class NorthVowel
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

                If (vowelBuffer(ConversionVowelBufferInfo.NORTH_VOWEL) Is Nothing) Then

                    vowelBuffer(ConversionVowelBufferInfo.NORTH_VOWEL) = Me
                    rCode = index + 1
                    currentState = TerminatorGraphInfo.NV

                Else

                    rCode = index
                    Return rCode
                End If

            End If

        End If

        Return rCode
    End Function

    ''' <summary>
    ''' A True entry at terminatorGraph(currentState, NV) means a north vowel may follow, and this
    ''' returns the opposite.
    ''' </summary>
    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
        If (terminatorGraph(currentState, TerminatorGraphInfo.NV)) Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
