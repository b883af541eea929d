' Names the special codes that SpecialScript.render matches against khmerUnicode, with LOW_BOUND
' equal to the first code. They are shared fields rather than constants, so their values can be
' reassigned at run time.
Option Strict On
Option Explicit On
Public Class SpecialScriptSet
    Public Shared LOW_BOUND As Integer = &H3000
    Public Shared KHA_NYO_AM As Integer = &H3000
    Public Shared SRAK_I_TOANDAKHIAT As Integer = &H3001
    Public Shared GIVE As Integer = &H3002
    Public Shared BA_AU As Integer = &H3003
    Public Shared BA_AA As Integer = &H3004
    Public Shared SRAK_AM As Integer = &H3005
    Public Shared SRAK_AA_REAHMUK As Integer = &H3006
    Public Shared ILLEGAL_LYY As Integer = &H3007
    Public Shared ILLEGAL_NYO As Integer = &H3008
End Class
