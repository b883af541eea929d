''' <summary>
''' Places a subscript in the south position. With currentState -1 it appends COEUNG followed by its
''' own character and returns index + 1. Otherwise it needs the graph to allow SSS after
''' currentState and the first subscript slot of coreBuffer to be empty. It then fills that slot,
''' sets currentState to SSS and returns index + 1. In any other case it returns index unchanged,
''' which ends the cluster.
''' </summary>
Public Class SouthSubscript
    Inherits SubScript

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        Dim rCode As Long = 0


        If (currentState = -1) Then

                output &= ChrW(VariousSignSet.COEUNG) & ChrW(khmerUnicode)
                rCode = index + 1

                Return rCode
        Else

            If (isTerminator(terminatorGraph, currentState)) Then

                Return index
            Else

                If (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) Is Nothing) Then

                    coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) = Me
                    currentState = TerminatorGraphInfo.SSS
                    rCode = index + 1

                Else
                    rCode = index
                    Return rCode

                End If

            End If
        End If

        Return rCode
    End Function

    ''' <summary>
    ''' Reads column SSS for the current state, and a False entry ends the cluster.
    ''' </summary>
    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
        If (terminatorGraph(currentState, TerminatorGraphInfo.SSS)) Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
