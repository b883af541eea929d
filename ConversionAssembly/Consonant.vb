''' <summary>
''' Base consonant script. render places it in the consonant slot of the cluster being built, and
''' combineCore writes that cluster out as Unicode. getShifter and getZeroNonJoiner give empty
''' defaults that the Muusikatoan and Triisap subclasses override.
''' </summary>
Public Class Consonant

    Inherits KhmerScript

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        ' State -1 accepts the consonant unconditionally. Otherwise, returning index unchanged
        ' leaves it unconsumed, either because the graph forbids C after the current state or
        ' because the cluster already has a consonant.
        If currentState <> -1 Then
            If Me.isTerminator(terminatorGraph, currentState) Then
                Return index
            End If
            If coreBuffer(ConversionCoreBufferInfo.CONSONANT) IsNot Nothing Then
                Return index
            End If
        End If
        coreBuffer(ConversionCoreBufferInfo.CONSONANT) = Me
        currentState = TerminatorGraphInfo.C
        Return index + 1
    End Function

    ''' <summary>
    ''' The order is consonant, COEUNG plus first subscript, COEUNG plus second subscript, then
    ''' shifter. Empty slots are skipped, so a bare consonant gives one character.
    ''' </summary>
    Public Function combineCore(ByVal coreBuffer() As KhmerScript) As String
        Dim ret As String = ""
        ret = ChrW(Me.khmerUnicode)
        'subscript 1
        If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) IsNot Nothing Then
            ret += ChrW(VariousSignSet.COEUNG) + ChrW(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode)
        End If
        'subscript 2
        If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) IsNot Nothing Then
            ret += ChrW(VariousSignSet.COEUNG) + ChrW(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode)
        End If
        'shifter
        If coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER) IsNot Nothing Then
            ret += ChrW(coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER).khmerUnicode)
        End If

        Return ret

    End Function

    Public Overridable Function getShifter() As Integer
        Return 0
    End Function

    Public Overridable Function getZeroNonJoiner(ByVal vowelBuffer() As KhmerScript, ByVal shifter As KhmerScript) As String
        Return ""
    End Function

    ''' <summary>
    ''' True when the graph has no edge from currentState to C.
    ''' </summary>
    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
        If terminatorGraph(currentState, TerminatorGraphInfo.C) Then
            Return False
        End If
        Return True
    End Function
End Class
