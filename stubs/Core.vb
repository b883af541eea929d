' Stand-in for Microsoft Office: the shared Office enums that the converters use.
Namespace Microsoft.Office.Core
    Public Enum MsoShapeType
        msoAutoShape = 1
        msoCallout = 2
        msoGroup = 6
        msoEmbeddedOLEObject = 7
        msoTextEffect = 15
        msoTextBox = 17
        msoTable = 19
        msoDiagram = 21
    End Enum

    Public Enum MsoTriState
        msoFalse = 0
        msoTrue = -1
        msoCTrue = 1
        msoTriStateMixed = -2
    End Enum

    Public Enum MsoDiagramType
        msoDiagramOrgChart = 1
        msoDiagramCycle = 2
        msoDiagramRadial = 3
        msoDiagramPyramid = 4
        msoDiagramVenn = 5
        msoDiagramTarget = 6
    End Enum
End Namespace
