Option Strict Off
Option Explicit On

Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' Registered for COM under this GUID and ProgId. The host object is late bound (Option Strict
''' Off), so the same calls work on each office host's Application.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("ADC17A8D-355E-4351-86EC-FB8661CE62CB"), _
 System.Runtime.InteropServices.ProgIdAttribute("PelriNo.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2
    ''' <summary>
    ''' WithEvents wires the Click handler. The handler stays connected only while this field
    ''' holds the button.
    ''' </summary>
    Private WithEvents MyButton As CommandBarButton

    ' This event is fired when the host application begins to shut down.
    Public Sub OnBeginShutdown(ByRef custom As System.Array) _
        Implements Extensibility.IDTExtensibility2.OnBeginShutdown

        ' Remove the command bar button.

        On Error Resume Next
        ' If the button was never created, this call fails and is skipped, so shutdown still
        ' finishes.
        MyButton.Delete()
        MyButton = Nothing

    End Sub

    ' This event is fired when the set of loaded add-ins changes.
    Public Sub OnAddInsUpdate(ByRef custom As System.Array) _
        Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    ' This event is fired after the startup is complete - when the host application
    ' whose startup you are extending has been completely started.
    Public Sub OnStartupComplete(ByRef custom As System.Array) _
        Implements Extensibility.IDTExtensibility2.OnStartupComplete

        ' Perform tasks that should be done when this add-in is fully loaded.

        On Error Resume Next
        ' Get the host's command bars.
        Dim theCommandBars As CommandBars = applicationObject.CommandBars

        ' Outlook's Application has no CommandBars. The failed access is skipped, the variable
        ' stays Nothing, and the active explorer's bars are used instead.
        If theCommandBars Is Nothing Then theCommandBars = _
            applicationObject.ActiveExplorer.CommandBars()

        ' Get the Standard command bar.
        Dim theStandardCommandBar As CommandBar = theCommandBars.Item("Standard")

        ' See if a button is already present (from an earlier installation).
        MyButton = theStandardCommandBar.Controls("Convert to Unicode")

        ' Add the button to the Standard toolbar if it's not present.
        If MyButton Is Nothing Then
            ' Add the button to the command bar and make it a push button.
            MyButton = theStandardCommandBar.Controls.Add(1)

            With MyButton
                ' The caption is also the key used to find an existing button at startup, so
                ' both strings must stay equal.
                .Caption = "Convert to Unicode"
                .Style = MsoButtonStyle.msoButtonCaption
                .Tag = "Convert to Unicode"
                .FaceId = 5
                .OnAction = "!<PelriNo.Connect>"
                .Visible = True
            End With
        End If

        ' Clean up.
        theStandardCommandBar = Nothing
        theCommandBars = Nothing

    End Sub

    ' This event is fired when the add-in is disconnected.
    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) _
        Implements Extensibility.IDTExtensibility2.OnDisconnection

        ' Perform tasks that should be done when this add-in is no longer available.

        On Error Resume Next
        ' If the host is not shutting down, get rid of the command bar button.
        If RemoveMode <> Extensibility.ext_DisconnectMode.ext_dm_HostShutdown Then _
            OnBeginShutdown(custom)

        ' Release the variables.
        applicationObject = Nothing

    End Sub

    ' This event is fired when the add-in is connected.
    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, _
    ByVal addInInst As Object, ByRef custom As System.Array) _
    Implements Extensibility.IDTExtensibility2.OnConnection

        ' Perform tasks that should be done when this add-in is first loaded.

        applicationObject = application
        addInInstance = addInInst

        ' When the add-in is loaded after the host has started, OnStartupComplete is not
        ' raised, so the button is added here.
        If connectMode <> Extensibility.ext_ConnectMode.ext_cm_Startup Then _
            OnStartupComplete(custom)

    End Sub

    ' This event is fired when the button is clicked.
    Private Sub MyButton_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles MyButton.Click

        System.IO.Directory.SetCurrentDirectory("C:\Program Files\Example Vendor\Unicode Conversion")
        ' The host is chosen by its exact Application.Name. An unlisted name does nothing.
        If applicationObject.name = "Microsoft Word" Then
            ' Shell returns at once with the converter shown normally. It does not wait for
            ' the converter to finish.
            Shell("C:\Program Files\Example Vendor\Unicode Conversion\wordautomation.exe", AppWinStyle.NormalFocus)

        ElseIf applicationObject.name = "Microsoft Excel" Then
            Shell("C:\Program Files\Example Vendor\Unicode Conversion\excelautomation.exe", AppWinStyle.NormalFocus)

        ElseIf applicationObject.name = "Microsoft PowerPoint" Then
            Shell("C:\Program Files\Example Vendor\Unicode Conversion\powerpointautomation.exe", AppWinStyle.NormalFocus)

        ElseIf applicationObject.name = "Outlook" Then
            ' Only one message can be exported, because every run writes the same temp.htm.
            If applicationObject.ActiveExplorer.Selection.Count = 1 Then
                If Not System.IO.Directory.Exists("c:/Temp") Then
                    System.IO.Directory.CreateDirectory("c:/Temp")
                End If

                ' Opening the message makes ActiveInspector refer to it for the steps below.
                applicationObject.ActiveExplorer.Selection.Item(1).display()

                If (applicationObject.ActiveInspector.IsWordMail()) Then
                    ' This stops Word prompts from blocking the unattended SaveAs.
                    applicationObject.ActiveInspector.WordEditor.Application.DisplayAlerts = Word.WdAlertLevel.wdAlertsNone

                    applicationObject.ActiveInspector.WordEditor.Application.ActiveDocument.SaveAs(FileName:="C:\Temp\temp.htm", FileFormat:=Word.WdSaveFormat.wdFormatHTML, LockComments:=False, Password:="", AddToRecentFiles:=True, WritePassword:="", ReadOnlyRecommended:=False, EmbedTrueTypeFonts:=False, SaveNativePictureFormat:=False, SaveFormsData:=False, SaveAsAOCELetter:=False)


                    ' If the mail is the only open Word document, quitting Word closes nothing
                    ' else. Otherwise only the mail's document is closed.
                    If (applicationObject.ActiveInspector.WordEditor.Application.Documents.Count < 2) Then
                        applicationObject.ActiveInspector.WordEditor.Application.Quit()
                    Else
                        applicationObject.ActiveInspector.WordEditor.Close()
                    End If

                Else
                    ' Output mode replaces any temp.htm left by an earlier run.
                    FileOpen(1, "C:\Temp\temp.htm", OpenMode.Output, OpenAccess.Write)
                    Try
                        Print(1, applicationObject.ActiveExplorer.Selection.Item(1).HTMLBody)
                    Finally
                        FileClose(1)
                    End Try
                    ' olDiscard closes the opened message without saving or prompting.
                    applicationObject.ActiveInspector.Close(Outlook.OlInspectorClose.olDiscard)

                End If

                System.IO.Directory.SetCurrentDirectory("C:\Program Files\Example Vendor\Unicode Conversion")
                Shell("C:\Program Files\Example Vendor\Unicode Conversion\outlookautomation.exe", AppWinStyle.NormalFocus)

            ElseIf applicationObject.ActiveExplorer.Selection.Count > 1 Then
                MsgBox("Please, select only one mail.", MsgBoxStyle.Exclamation)
            Else
                MsgBox("No mail selected.", MsgBoxStyle.Exclamation)
            End If

        ElseIf applicationObject.name = "Microsoft Publisher" Then
            Shell("C:\Program Files\Example Vendor\Unicode Conversion\publisherautomation.exe", AppWinStyle.NormalFocus)
        End If

    End Sub

    ' The host application
    Private applicationObject As Object

    Private addInInstance As Object
End Class
