' A Windows form that uses PowerPoint through COM interop to save a presentation under a new path
' and then run Convert on that copy. On load it attaches to a running PowerPoint and fills the
' source and target boxes from its active presentation. The browse and save-as handlers let the
' user change those paths. The convert button's caption holds the form's state: clicking it while
' idle opens or reuses the source, saves it to the target, calls Convert and saves again, and
' clicking it during a run saves and sets terminator. The fields myApp, myPresent and the two
' has-active flags carry the instance and presentation between handlers.
Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
#Region " Automation "

Public Class Automation

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' STAThread is needed because both the COM objects and the WinForms file dialogs expect a
    ''' single-threaded apartment.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(New Automation)

    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        Browse_Status = True

        OFD.ShowDialog()
        If OFD.FileName.Trim <> "" Then
            txtBrowse.Text = OFD.FileName
            ' The default target is the source with "(Unicode)" put before the last dot, so
            ' "C:\a\deck.ppt" becomes "C:\a\deck(Unicode).ppt".
            txtSaveAs.Text = txtBrowse.Text.Insert(txtBrowse.Text.LastIndexOf("."), "(Unicode)")
            btnConvert.Select()
            ' Picking a file marks both flags so btnConvert_Click goes on to the open-or-reuse
            ' branch, although that handler resets them from GetObject first.
            hasActiveApplication = True
            hasActivePresentation = True
        Else
            hasActiveApplication = False
            hasActivePresentation = False

        End If


    End Sub

    Private Sub btnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        SFD.ShowDialog()
        If SFD.FileName.Trim <> "" Then
            txtSaveAs.Text = SFD.FileName
            btnConvert.Select()
        End If

    End Sub

    Private Sub Automation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Opening accepts three extensions, but saving offers only .ppt, which matches the
        ' ppSaveAsPresentation format used by SaveAs.
        OFD.Filter = "Power Point Presentations(*.ppt, *.pps, *.pot)|*.ppt;*.pps;*.pot"
        SFD.Filter = "Power Point Presentations(*.ppt)|*.ppt"
        Browse_Status = False
        Dim myException As Exception
        Try
            ' GetObject with no path attaches to a PowerPoint that is already running. It throws
            ' if none is running or if that instance has no active presentation, and the Catch
            ' then starts a new instance instead.
            myApp = CType(GetObject(, "PowerPoint.Application"), PowerPoint.Application)
            hasActiveApplication = True
            myPresent = myApp.ActivePresentation
            hasActivePresentation = True

        Catch myException

            myApp = New PowerPoint.Application
            txtBrowse.Select()
        End Try
        If hasActiveApplication = True Then
            Try
                ' A presentation with unsaved changes is refused here and both paths are cleared,
                ' so the user must save it and browse again.
                If myPresent.Saved = MsoTriState.msoFalse Then
                    MsgBox("The active presentation [" & myPresent.FullName & "]" & vbCrLf & "Is not saved." & vbCrLf & "Please save your presentation before converting.", MsgBoxStyle.Information, "Power Point Khmer Standardization")
                    txtBrowse.Text = ""
                    txtSaveAs.Text = ""
                    btnBrowse.Select()
                    Exit Sub
                Else
                    txtBrowse.Text = myApp.ActivePresentation.FullName
                    txtSaveAs.Text = txtBrowse.Text.Insert(txtBrowse.Text.LastIndexOf("."), "(Unicode)")

                    myPresent = myApp.ActivePresentation
                    hasActivePresentation = True
                    hasActiveApplication = True
                    btnConvert.Select()
                End If
            Catch myException

            End Try

        End If
    End Sub

    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click
        ' The button caption is the only state switch. It reads "Convert to Unicode" when idle and
        ' "Stop Conversion Process" while a run is in progress, so changing either text means
        ' changing these Case labels and the check in Automation_Closed.
        Select Case btnConvert.Text

#Region " case of Conversion Starting Process "

            Case "Convert to Unicode"

                btnConvert.Text = "Stop Conversion Process"
                ' terminator is cleared at the start of each run and set only by the stop branch
                ' below.
                terminator = False
                ' Browse and save-as stay disabled for the whole run. Every early exit below has
                ' to enable them again.
                btnBrowse.Enabled = False
                btnSaveAs.Enabled = False

                Dim myException As Exception
                Try
                    ' This is the same attach-or-create step as in Automation_Load, repeated so
                    ' that a PowerPoint closed or opened since load is picked up.
                    myApp = CType(GetObject(, "PowerPoint.Application"), PowerPoint.Application)
                    hasActiveApplication = True
                    myPresent = myApp.ActivePresentation
                    hasActivePresentation = True

                Catch myException

                    myApp = New PowerPoint.Application
                    txtBrowse.Select()
                End Try

                If txtBrowse.Text.Trim = "" Then
                    MsgBox("There is no document to convert," & vbCrLf & "Please browse the document to convert.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Power Point Khmer Standardization")
                    btnBrowse.Select()

                    btnConvert.Text = "Convert to Unicode"

                    btnBrowse.Enabled = True
                    btnSaveAs.Enabled = True
                    Exit Sub
                End If

                If hasActiveApplication = True Then

                    If txtSaveAs.Text.Trim = "" Then
                        MsgBox("Please select the path to Save the converted document.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Power Point Khmer Standardization")
                        btnSaveAs.Select()

                    ElseIf hasActivePresentation = True Then

                        ' If the source is already open in this instance, that presentation object
                        ' is reused. Otherwise the Else branch opens it from disk.
                        If ExistsPresentation(txtBrowse.Text) = True Then
                            Try

                                myPresent = myApp.Presentations.Item(GetIndexOf(txtBrowse.Text))

                                If File.Exists(txtSaveAs.Text) Then
                                    ' Answering No cancels the run, restores the idle caption and
                                    ' buttons, and clears the target so the user has to choose
                                    ' another path.
                                    If MsgBox("The file [" & txtSaveAs.Text & "] already exists," & vbCrLf & "Do you want to over wirte this file?", MsgBoxStyle.YesNo, "Power Point Khmer Standardization") = MsgBoxResult.No Then
                                        btnConvert.Text = "Convert to Unicode"

                                        btnBrowse.Enabled = True
                                        btnSaveAs.Enabled = True
                                        txtSaveAs.Text = ""
                                        btnSaveAs.Select()
                                        Exit Sub
                                    End If
                                End If

                                ' A presentation already open at the target path is closed first
                                ' so that SaveAs can write over it, unless it is the source itself.
                                If ExistsPresentation(txtSaveAs.Text) And txtSaveAs.Text <> txtBrowse.Text Then
                                    myApp.Presentations.Item(GetIndexOf(txtSaveAs.Text)).Close()
                                End If

                                ' SaveAs comes before Convert so that the changes made by Convert
                                ' go to the target file and the source file on disk is left as it
                                ' was. The second Save then writes the converted content to the
                                ' target.
                                myPresent.SaveAs(txtSaveAs.Text, PowerPoint.PpSaveAsFileType.ppSaveAsPresentation, MsoTriState.msoTriStateMixed)
                                PBar.Value = 10
                                Convert(Me)
                                myPresent.Save()
                                ' From here on the presentation lives at the target path, so the
                                ' source box is pointed at it.
                                txtBrowse.Text = txtSaveAs.Text

                            Catch myException
                                MsgBox(myException.Message, MsgBoxStyle.Critical, "Power Point Khmer Standardization")
                            End Try
                        Else
                            Try
                                ' The instance is made visible before opening, so the presentation
                                ' Convert works on can be seen.
                                myApp.Visible = MsoTriState.msoCTrue
                                myPresent = myApp.Presentations.Open(txtBrowse.Text)

                                If File.Exists(txtSaveAs.Text) Then
                                    If MsgBox("The file [" & txtSaveAs.Text & "] already exists," & vbCrLf & "Do you want to over wirte this file?", MsgBoxStyle.YesNo, "Power Point Khmer Standardization") = MsgBoxResult.No Then
                                        btnConvert.Text = "Convert to Unicode"

                                        btnBrowse.Enabled = True
                                        btnSaveAs.Enabled = True
                                        txtSaveAs.Text = ""
                                        btnSaveAs.Select()
                                        Exit Sub
                                    End If
                                End If

                                ' The same close-before-overwrite rule as in the first branch
                                ' applies here.
                                If ExistsPresentation(txtSaveAs.Text) And txtSaveAs.Text <> txtBrowse.Text Then
                                    myApp.Presentations.Item(GetIndexOf(txtSaveAs.Text)).Close()
                                End If

                                myPresent.SaveAs(txtSaveAs.Text, PowerPoint.PpSaveAsFileType.ppSaveAsPresentation, MsoTriState.msoTriStateMixed)
                                PBar.Value = 10
                                Convert(Me)

                                myPresent.Save()
                                txtBrowse.Text = txtSaveAs.Text

                            Catch myException
                                MsgBox(myException.Message, MsgBoxStyle.Critical, "Power Point Khmer Standardization")
                            End Try

                        End If


                    End If
                End If

                ' This is reached after success, after a reported error, and when no save path
                ' was chosen; in every case the form goes back to its idle state.
                btnConvert.Text = "Convert to Unicode"
                PBar.Value = 0
                btnBrowse.Enabled = True
                btnSaveAs.Enabled = True

#End Region

#Region " case of Conversion Stopping Process "

            ' Stopping saves whatever myPresent holds now to its current path, which after SaveAs
            ' is the target. It then sets terminator, and any exception in this step is swallowed.
            Case "Stop Conversion Process"
                Dim myException As Exception
                Try
                    btnConvert.Text = "Convert to Unicode"

                    btnBrowse.Enabled = True
                    btnSaveAs.Enabled = True

                    ' The source box is pointed at the target because the partly converted
                    ' presentation is saved there.
                    txtBrowse.Text = txtSaveAs.Text
                    myPresent.Save()

                    PBar.Value = 0
                    btnBrowse.Select()
                    terminator = True
                    MsgBox("Conversion aborted.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Power Point Khmer Standardization")
                Catch myException
                End Try

#End Region

        End Select

    End Sub

    Private Sub Automation_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' The presentation is saved and closed on exit only while the caption shows a run in
        ' progress and the progress value is still below 1000. Errors during this step are
        ' ignored.
        If PBar.Value < 1000 And btnConvert.Text = "Stop Conversion Process" Then
            Try
                myPresent.Save()
                myPresent.Close()
            Catch
            End Try
        End If
        ' Dropping the reference and forcing a collection lets the runtime release its COM wrapper
        ' for the PowerPoint instance.
        myApp = Nothing
        System.GC.Collect()
    End Sub
End Class

#End Region
