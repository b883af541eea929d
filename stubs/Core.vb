' Stand-in for Microsoft Office: the shared Office enums that the converters use.
Namespace Microsoft.Office.Core
    Public Enum MsoShapeType
        msoAutoShape = 1
        msoCallout = 2
        msoGroup = 6
        msoTextEffect = 15
        msoTextBox = 17
    End Enum

    Public Enum MsoTriState
        msoFalse = 0
        msoTrue = -1
    End Enum
End Namespace
