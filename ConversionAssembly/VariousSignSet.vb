' Names the code values of the various signs, which callers pass to ChrW to write characters, as
' SpecialScript does with COEUNG and NIKAHIT. They are mutable shared fields, so changing one
' changes every comparison and output that reads it.
Option Strict On
Option Explicit On
Public Class VariousSignSet
    Public Shared NIKAHIT As Integer = &H17C6
    Public Shared REAHMUK As Integer = &H17C7
    Public Shared YUUKALEAPINTU As Integer = &H17C8
    Public Shared BANTOC As Integer = &H17CB
    Public Shared ROBAT As Integer = &H17CC
    Public Shared TOANDAKHIAT As Integer = &H17CD
    Public Shared KAKABAT As Integer = &H17CE
    Public Shared AHSDA As Integer = &H17CF
    Public Shared SANNYA As Integer = &H17D0
    Public Shared VIRIAM As Integer = &H17D1
    Public Shared COEUNG As Integer = &H17D2
    Public Shared BATHAMASAT As Integer = &H17D3
    Public Shared KHAN As Integer = &H17D4
    Public Shared BARIYOOSAN As Integer = &H17D5
    Public Shared CAMNU_PII_KUUK As Integer = &H17D6
    Public Shared LEK_TOO As Integer = &H17D7
    Public Shared BEYYAL As Integer = &H17D8
    Public Shared MUAN As Integer = &H17D9
    Public Shared KOOMUUT As Integer = &H17DA

End Class
