''' <summary>
''' Column indices into terminatorGraph and the state values kept in currentState. Each render
''' method checks terminatorGraph(currentState, its own index) before it accepts an item.
''' </summary>
Public Class TerminatorGraphInfo

    Public Shared C As Byte = &H0
    Public Shared CS As Byte = &H1
    Public Shared WV As Byte = &H2
    Public Shared NV As Byte = &H3
    Public Shared SV As Byte = &H4
    Public Shared EV As Byte = &H5
    Public Shared WSS As Byte = &H6
    Public Shared SSS As Byte = &H7
    Public Shared ESS As Byte = &H8
    Public Shared VS As Byte = &H9

End Class
