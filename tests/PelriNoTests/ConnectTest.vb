Imports System.IO
Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

''' <summary>
''' Loads the add-in into stand-in hosts, as Office does.
''' </summary>
Public Class ConnectTest
    ''' <summary>
    ''' The caption is used both to find the button and as its expected Tag.
    ''' </summary>
    Private Const Caption As String = "Convert to Unicode"

    ''' <summary>
    ''' Casting every control on the "Standard" bar to CommandBarButton throws if another control
    ''' type is present, so this also checks that the bar holds only buttons.
    ''' </summary>
    Private Shared Function Captions(bars As CommandBars) As String()
        Return bars("Standard").Controls.Cast(Of CommandBarButton)().Select(Function(c) c.Caption).ToArray()
    End Function

    <Fact>
    Public Sub TheButtonIsAddedOnceAndGoesAtDisconnectionButNotAtHostShutdown()
        Dim app As New Word.Application()
        ' An empty array is passed as the custom argument to every callback.
        Dim custom As Array = New Object() {}
        Dim addIn As New PelriNo.Connect()
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        ' At ext_cm_Startup no button exists yet.
        Assert.Empty(Captions(app.CommandBars))
        addIn.OnStartupComplete(custom)
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, Nothing, custom)
        ' The button arrives after startup completes. Connecting again after startup still leaves
        ' exactly one.
        Assert.Equal({Caption}, Captions(app.CommandBars))
        Dim button As CommandBarButton = app.CommandBars("Standard").Controls(Caption)
        ' OnAction uses the "!<ProgID>" form, which routes the click back to the add-in.
        Assert.Equal({"Convert to Unicode", "!<PelriNo.Connect>"}, {button.Tag, button.OnAction})

        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        ' A host shutdown leaves the button on the bar.
        Assert.Equal({Caption}, Captions(app.CommandBars))
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, Nothing, custom)
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, custom)
        ' A reconnect followed by a user close removes the button, and no second copy is left
        ' behind.
        Assert.Empty(Captions(app.CommandBars))
    End Sub

    ''' <summary>
    ''' In Outlook the button is on the explorer's bar; a click with one mail selected writes its
    ''' HTML body to the temp file, in the install folder that the click moves to, before the
    ''' converter's start (a Windows path) fails here.
    ''' </summary>
    <Fact>
    Public Sub AnOutlookClickExportsTheSelectedMail()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' The install folder is combined under dir, so the test creates it and reads the exported
        ' file from inside it.
        Dim install As String = Path.Combine(dir, "C:\Program Files\Example Vendor\Unicode Conversion")
        Directory.CreateDirectory(install)
        File.WriteAllText(Path.Combine(dir, "mail.htm"), "<html><body><p>body</p></body></html>")
        Environment.SetEnvironmentVariable("OFFICE_STANDIN_OUTLOOK", dir)
        Environment.SetEnvironmentVariable("OFFICE_STANDIN_OUTLOOK_SELECTION", "mail.htm")
        ' The click moves the current directory, so the Finally block restores it for other tests.
        Dim before As String = Environment.CurrentDirectory
        Try
            Dim app As New Outlook.Application()
            Dim custom As Array = New Object() {}
            Dim addIn As New PelriNo.Connect()
            addIn.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, Nothing, custom)
            Environment.CurrentDirectory = dir
            ' Execute raises the click. The converter's start then throws, but only after the
            ' export has written the body.
            Assert.Throws(Of DirectoryNotFoundException)(Sub() app.ActiveExplorer.CommandBars("Standard").Controls(Caption).Execute())
            ' TrimEnd allows trailing whitespace added by the export.
            Assert.Equal("<html><body><p>body</p></body></html>", File.ReadAllText(Path.Combine(install, "C:\Temp\temp.htm")).TrimEnd())
            ' No inspector is opened: the mail is read through the explorer's selection.
            Assert.Null(app.ActiveInspector)
        Finally
            Environment.CurrentDirectory = before
            Environment.SetEnvironmentVariable("OFFICE_STANDIN_OUTLOOK", Nothing)
            Environment.SetEnvironmentVariable("OFFICE_STANDIN_OUTLOOK_SELECTION", Nothing)
        End Try
    End Sub
End Class
