' Stand-in for Microsoft Office: the shared Office enums, the host's command bars and the add-in
' interface that the converters and the add-in use.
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

    Public Enum MsoButtonStyle
        msoButtonCaption = 2
    End Enum

    ''' <summary>
    ''' A host's command bars: each application has a "Standard" bar.
    ''' </summary>
    Public Class CommandBars
        Private ReadOnly bars As New List(Of CommandBar) From {New CommandBar("Standard")}

        Default Public ReadOnly Property Item(Index As Object) As CommandBar
            Get
                ' Bars are found only by name: a number such as 1 is compared as the text "1" and
                ' then fails, unlike Office, which also picks a bar by position.
                Return bars.First(Function(b) b.Name = CStr(Index))
            End Get
        End Property
    End Class

    Public Class CommandBar
        Public ReadOnly Property Name As String
        Public ReadOnly Property Controls As New CommandBarControls()

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class CommandBarControls
        Implements IEnumerable
        Friend ReadOnly List As New List(Of CommandBarButton)

        ''' <summary>
        ''' The control with this caption; an unknown caption raises an error, as in Office.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As CommandBarButton
            Get
                ' Only captions are matched, so a number is read as a caption, unlike Office,
                ' where it picks the control at that position.
                Dim c As CommandBarButton = List.Find(Function(b) b.Caption = CStr(Index))
                If c Is Nothing Then Throw New ArgumentException("No control is named " & CStr(Index) & ".")
                Return c
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>
        ''' Type is ignored and every control added is a CommandBarButton, unlike Office.
        ''' </summary>
        Public Function Add(Optional Type As Object = Nothing) As CommandBarButton
            Dim b As New CommandBarButton(Me)
            List.Add(b)
            Return b
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class CommandBarButton
        Private ReadOnly owner As CommandBarControls
        Public Property Caption As String = ""
        Public Property Style As MsoButtonStyle
        Public Property Tag As String = ""
        Public Property FaceId As Integer
        Public Property OnAction As String = ""
        Public Property Visible As Boolean
        Public Event Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Sub New(owner As CommandBarControls)
            Me.owner = owner
        End Sub

        Public Sub Delete()
            owner.List.Remove(Me)
        End Sub

        ''' <summary>
        ''' Clicks the button: its Click handlers run.
        ''' </summary>
        Public Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub
    End Class
End Namespace

Namespace Extensibility
    Public Enum ext_ConnectMode
        ext_cm_AfterStartup = 0
        ext_cm_Startup = 1
    End Enum

    Public Enum ext_DisconnectMode
        ext_dm_HostShutdown = 0
        ext_dm_UserClosed = 1
    End Enum

    ''' <summary>
    ''' What a host calls on an add-in that it loads.
    ''' </summary>
    Public Interface IDTExtensibility2
        Sub OnConnection(Application As Object, ConnectMode As ext_ConnectMode, AddInInst As Object, ByRef custom As Array)
        Sub OnDisconnection(RemoveMode As ext_DisconnectMode, ByRef custom As Array)
        Sub OnAddInsUpdate(ByRef custom As Array)
        Sub OnStartupComplete(ByRef custom As Array)
        Sub OnBeginShutdown(ByRef custom As Array)
    End Interface
End Namespace
