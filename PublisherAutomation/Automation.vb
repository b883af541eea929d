Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Publisher
Imports ConversionAssembly
Public Class Automation

    ''' <summary>
    ''' Office COM automation runs in a single-threaded apartment, so the entry point must be STA
    ''' before the form starts its message loop.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New Automation())
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region " Local Procedure"
#Region "Button Click"
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' Browse_Status is set here and cleared on load; none of the handlers shown read it.
        Browse_Status = True
        Me.OFD.ShowDialog()
        ' An empty file name after the dialog is treated as a cancel, and both flags are cleared
        ' so the conversion branches that depend on them are skipped.
        If (Me.OFD.FileName.Trim = "") Then
            hasActiveApplication = False
            hasActiveDocument = False
        Else
            Me.txtBrowse.Text = Me.OFD.FileName
            ' The target name is the source with "(Unicode)" inserted before its last dot, so
            ' "C:\docs\news.pub" becomes "C:\docs\news(Unicode).pub".
            Me.txtSaveAs.Text = (Me.txtBrowse.Text.Insert(Me.txtBrowse.Text.LastIndexOf("."), "(Unicode)"))
            Me.btnConvert.Select()
            hasActiveApplication = True
            hasActiveDocument = True
        End If

    End Sub

    Private Sub btnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        Me.SFD.ShowDialog()
        ' A cancelled save dialog leaves the current target path unchanged.
        If (Me.SFD.FileName.Trim = "") Then
        Else
            Me.txtSaveAs.Text = Me.SFD.FileName
            Me.btnConvert.Select()
        End If

    End Sub
#End Region

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.OFD.Filter = "Publisher Files(*.pub)|*.pub"
        Me.SFD.Filter = "Publisher Files(*.pub)|*.pub"
        Browse_Status = False
        Try
            ' GetObject with no path attaches to an already running Publisher and throws if none
            ' is running. It also throws if the following ActiveDocument read fails, and either
            ' way the catch starts a fresh instance.
            myPublisher = _
                CType(GetObject(, "Publisher.Application"), Publisher.Application)
            hasActiveApplication = True
            myDocument = myPublisher.ActiveDocument
            hasActiveDocument = True
        Catch ex As Exception
            myPublisher = New Publisher.Application
            Me.txtBrowse.Select()
        End Try
        ' The flag is only True here if attaching to a running Publisher succeeded, so an instance
        ' started by the catch skips the active-document check.
        If (hasActiveApplication) Then
            Try
                ' An unsaved active document has no reliable file on disk to copy, so the paths
                ' are cleared and the user must save or browse first.
                If (Not (myDocument.Saved)) Then
                    MsgBox( _
                            "The active document [" & myDocument.FullName & _
                            "]" & vbNewLine & _
                            "Is not saved." & vbNewLine & "Please save your document before converting", _
                            MsgBoxStyle.Information, _
                            "Publisher Khmer Standardization")
                    Me.txtBrowse.Text = ""
                    Me.txtSaveAs.Text = ""
                    Me.btnBrowse.Select()
                    Exit Sub
                Else
                    ' This builds the same "(Unicode)" target name as the Browse handler, this
                    ' time from the document already open in Publisher.
                    Me.txtBrowse.Text = myPublisher.ActiveDocument.FullName
                    Me.txtSaveAs.Text = Me.txtBrowse.Text _
                                        .Insert(Me.txtBrowse.Text.LastIndexOf("."), "(Unicode)")
                    myDocument = myPublisher.ActiveDocument
                    hasActiveDocument = True
                    hasActiveApplication = True
                    Me.btnConvert.Select()
                End If

            Catch ex As Exception

            End Try

        End If

    End Sub

    Private Sub Automation_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' If the window closes mid-run, shown by the Stop caption with the progress value still
        ' under 1000, the partly converted document is saved and closed so Publisher is not left
        ' holding it.
        If (Me.PBar.Value < 1000) And (btnConvert.Text = "Stop Conversion Process") Then
            Try
                myDocument.Save()
                myDocument.Close()
            Catch ex As Exception

            End Try
        End If
        ' Dropping the COM reference and forcing a collection lets the runtime wrapper release its
        ' hold on the Publisher process.
        myPublisher = Nothing
        GC.Collect()
        Exit Sub

    End Sub

    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click
        ' The caption acts as a two-state switch: "Convert to Unicode" starts a run and "Stop
        ' Conversion Process" aborts it.
        Select Case Me.btnConvert.Text
            Case "Convert to Unicode"

                Me.btnConvert.Text = "Stop Conversion Process"
                ' Terminate is cleared before each run and set again by the Stop branch.
                Terminate = False
                Me.btnBrowse.Enabled = False
                Me.btnSaveAs.Enabled = False
                Try

                    ' This repeats the load-time attach so a Publisher started or closed since the
                    ' form opened is picked up before converting.
                    myPublisher = _
                            CType(GetObject(, "Publisher.Application"), Publisher.Application)
                    hasActiveApplication = True
                    myDocument = myPublisher.ActiveDocument
                    hasActiveDocument = True

                Catch ex As Exception
                    myPublisher = New Publisher.Application
                    Me.txtBrowse.Select()
                End Try

                If (Me.txtBrowse.Text.Trim() = "") Then
                    MsgBox( _
                            "There is no document to convert," & vbNewLine & _
                            "Please browse the document to convert.", _
                            MsgBoxStyle.Exclamation, "Pubisher Khmer standardization")
                    Me.btnBrowse.Select()
                    Me.btnConvert.Text = "Convert to Unicode"
                    Me.btnBrowse.Enabled = True
                    Me.btnSaveAs.Enabled = True
                    Exit Sub
                End If
                If (hasActiveApplication) Then
                    If Me.txtSaveAs.Text.Trim() = "" Then
                        MsgBox( _
                                "Please select the path to Save the converted document.", _
                                MsgBoxStyle.Exclamation, "Pubisher Khmer standardization")
                        Me.btnSaveAs.Select()
                    Else
                        ' Two paths follow. A document already open in Publisher is reused through
                        ' its index in Documents, while any other file is opened from disk.
                        If hasActiveDocument Then
                            If ExistsDocument(Me.txtBrowse.Text) Then
                                'This document is already open in Publisher
                                Try
                                    myDocument = myPublisher.Documents(GetIndexOf(Me.txtBrowse.Text))
                                    ' Overwriting needs consent. Declining resets the controls and
                                    ' clears the target so the user has to choose a new path.
                                    If (System.IO.File.Exists(Me.txtSaveAs.Text)) Then
                                        If MsgBox( _
                                                "The file [" & Me.txtSaveAs.Text & _
                                                "] already exists," & vbNewLine & _
                                        "Do you want to over wirte this file?", _
                                        MsgBoxStyle.YesNo, "Pubisher Khmer standardization") = MsgBoxResult.No Then
                                            Me.btnConvert.Text = "Convert to Unicode"
                                            Me.btnBrowse.Enabled = True
                                            Me.btnSaveAs.Enabled = True
                                            Me.txtSaveAs.Text = ""
                                            Me.btnSaveAs.Select()
                                            Exit Sub
                                        Else
                                            ' Close the target file if it is open, unless it is the source
                                            If ExistsDocument(Me.txtSaveAs.Text) = True And Me.txtSaveAs.Text <> Me.txtBrowse.Text Then
                                                ' An open copy of the target file is closed first so
                                                ' SaveAs can replace it.
                                                myPublisher.Documents(GetIndexOf(Me.txtSaveAs.Text)).Close()
                                            End If
                                        End If
                                    End If
                                    ' SaveAs runs before Convert, so the conversion changes the
                                    ' new copy and the source file on disk stays as it was. The
                                    ' following Save then writes the converted content to the
                                    ' target.
                                    myDocument.SaveAs(Me.txtSaveAs.Text, PbFileFormat.pbFilePublication, True)
                                    ' The progress bar is moved off zero before the long
                                    ' conversion call starts.
                                    PBar.Value = 10
                                    Convert(Me)
                                    myDocument.Save()
                                    ' Afterwards the source box shows the converted file, which is
                                    ' now the document held in myDocument.
                                    Me.txtBrowse.Text = Me.txtSaveAs.Text
                                Catch ex As Exception
                                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Pubisher Khmer standardization")
                                End Try

                            Else
                                Try
                                    'This document is not open yet
                                    myDocument = _
                                    myPublisher.Open(Me.txtBrowse.Text, False, True, _
                                                     PbSaveOptions.pbPromptToSaveChanges)

                                    If (System.IO.File.Exists(Me.txtSaveAs.Text)) Then
                                        If MsgBox( _
                                                "The file [" & Me.txtSaveAs.Text & _
                                                "] already exists," & vbNewLine & _
                                        "Do you want to over wirte this file?", _
                                        MsgBoxStyle.YesNo, "Pubisher Khmer standardization") = MsgBoxResult.No Then
                                            ' On refusal, the document this branch opened is
                                            ' closed again, so Publisher is left as it was before
                                            ' the click.
                                            myDocument.Close()
                                            Me.btnConvert.Text = "Convert to Unicode"
                                            Me.btnBrowse.Enabled = True
                                            Me.btnSaveAs.Enabled = True
                                            Me.txtSaveAs.Text = ""
                                            Me.btnSaveAs.Select()
                                            Exit Sub
                                        Else
                                            ' Close the target file if it is open, unless it is the source
                                            If ExistsDocument(Me.txtSaveAs.Text) = True And Me.txtSaveAs.Text <> Me.txtBrowse.Text Then
                                                myPublisher.Documents(GetIndexOf(Me.txtSaveAs.Text)).Close()
                                            End If
                                        End If
                                    End If
                                    myDocument.SaveAs(Me.txtSaveAs.Text, PbFileFormat.pbFilePublication, True)
                                    PBar.Value = 10
                                    Convert(Me)
                                    myDocument.Save()
                                    Me.txtBrowse.Text = Me.txtSaveAs.Text
                                    ' Only this branch closes the document, because it opened it;
                                    ' the already-open branch leaves the user's document open.
                                    myDocument.Close()
                                Catch ex As Exception
                                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Pubisher Khmer standardization")
                                End Try
                            End If
                        End If
                    End If
                End If
                ' The controls are reset here after every outcome, including exceptions reported
                ' in the branches above.
                Me.btnConvert.Text = "Convert to Unicode"
                ' Clearing the progress bar and re-enabling both path buttons returns the form to
                ' its idle state for the next run.
                Me.PBar.Value = 0
                Me.btnBrowse.Enabled = True
                Me.btnSaveAs.Enabled = True
            Case "Stop Conversion Process"
                Me.btnConvert.Text = "Convert to Unicode"
                Me.btnBrowse.Enabled = True
                Me.btnSaveAs.Enabled = True
                ' During a run myDocument has already been saved under the target name, so the
                ' saved partial result is at the target path, and the source box is pointed there.
                Me.txtBrowse.Text = Me.txtSaveAs.Text
                myDocument.Save()
                Me.PBar.Value = 0
                Me.btnBrowse.Select()
                ' Terminate is raised only after the partial document has been saved and the
                ' controls reset.
                Terminate = True
                MsgBox("Conversion aborted.", MsgBoxStyle.Information, "Pubisher Khmer standardization")
        End Select
    End Sub

#End Region

End Class
