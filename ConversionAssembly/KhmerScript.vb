''' <summary>
''' Defines byte tags for each kind of script item, plus the abstract base the item classes extend,
''' which holds one code and a render step.
''' </summary>
Public Class KhmerScriptSet
    Public Shared CONSONANT As Byte = 1
    Public Shared SPECIAL_SCRIPT As Byte = 2
    Public Shared INDEPENDENT_SCRIPT As Byte = 3
    Public Shared CONSONANT_SHIFTER As Byte = 4
    Public Shared WEST_SUBSCRIPT As Byte = 5
    Public Shared EAST_SUBSCRIPT As Byte = 6
    Public Shared SOUTH_SUBSCRIPT As Byte = 7
    Public Shared WEST_VOWEL As Byte = 8
    Public Shared EAST_VOWEL As Byte = 9
    Public Shared SOUTH_VOWEL As Byte = 10
    Public Shared NORTH_VOWEL As Byte = 11
    Public Shared VARIOUS_SIGN As Byte = 12
    Public Shared CONSONANT_MUUSIKATOAN As Byte = 14
    Public Shared CONSONANT_TRIISAP As Byte = 13
End Class

Public MustInherit Class KhmerScript

    Protected khUnicode As Integer

    ''' <summary>
    ''' The subclasses here return index + 1 when they take the item and index itself when it must
    ''' start a new cluster. A currentState of -1 makes them write straight to output.
    ''' </summary>
    Public MustOverride Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long

    Public Sub New(ByVal code As Integer)
        khUnicode = code
    End Sub

    Public Property khmerUnicode() As Integer
        Get
            Return khUnicode
        End Get
        Set(ByVal Value As Integer)
            khUnicode = Value
        End Set
    End Property


End Class
