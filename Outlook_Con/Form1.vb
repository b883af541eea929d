' Converts the HTML body of the mail selected in a running Outlook by passing it through Word:
' Word opens a temp HTML file, convert works on that document, and Word saves it back as HTML. The
' saved text then replaces the first selected item's HTMLBody. The Word and Outlook references are
' kept in fields so that the exit button and the close handler can shut Word and delete the temp
' file and folder. A finished conversion ends the whole process with End instead of returning to
' the form.
Imports word = Microsoft.Office.Interop.Word
Imports outlook = Microsoft.Office.Interop.Outlook

Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

#Region " Declaration "
    Private wapp As word.Application
    Private wdoc As word.Document
    Private FName As String

    Private olapp As outlook.Application
    Private olexp As outlook.Explorer
    Private olsel As outlook.Selection
#End Region

    ''' <summary>
    ''' Drops every COM reference and forces a collection so the Word and Outlook wrappers can be
    ''' released; callers run GC.Collect again afterwards.
    ''' </summary>
    Sub ClearObject()
        wapp = Nothing
        wdoc = Nothing

        olapp = Nothing
        olexp = Nothing
        olsel = Nothing

        System.GC.Collect()
    End Sub

    Private Sub btnconvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnconvert.Click
        Try
            Me.btnconvert.Enabled = False
            ' temp.htm must already exist here; if Open fails, the error is shown and the run ends.
            FName = "C:\Temp\temp.htm"
            ' A new Word instance is created rather than attached to, so the later Quit closes
            ' only this one.
            wapp = New word.ApplicationClass
            ' With alerts off, Open and SaveAs do not stop on Word dialogs.
            wapp.DisplayAlerts = word.WdAlertLevel.wdAlertsNone

            wdoc = wapp.Documents.Open(FileName:=FName)

        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        End Try


        Try
            ' GetObject with no path attaches to an Outlook that is already running; if none runs
            ' or no explorer is active, the catch asks the user to open it.
            olapp = GetObject(, "outlook.application")

            olexp = olapp.ActiveExplorer
            olsel = olexp.Selection

        Catch ex As Exception
            MsgBox("Please, Open Your Ms.Outlook and select email you want to convert.", vbExclamation)
            Exit Sub
        End Try


        Try
            ' convert runs with this folder as the current directory, so relative paths resolve
            ' there.
            System.IO.Directory.SetCurrentDirectory("C:\Program Files\IxdeTec\UnicodeConversionSetup")
            convert(wdoc)
        Catch ex As Exception
            ' The mail keeps its body: nothing unconverted is written back or called completed.
            MsgBox(ex.Message, vbCritical)
            Exit Sub
        End Try

        Try
            ' Writes the document back over the same path as HTML, which is the file the reader
            ' below loads.
            wapp.ActiveDocument.SaveAs(FileName:=FName, FileFormat:=word.WdSaveFormat.wdFormatHTML, LockComments:=False, Password:="", AddToRecentFiles:=True, WritePassword:="", ReadOnlyRecommended:=False, EmbedTrueTypeFonts:=False, SaveNativePictureFormat:=False, SaveFormsData:=False, SaveAsAOCELetter:=False)
        Catch ex As Exception
        End Try

        Try
            If PBar.Value = PBar.Maximum Then btnexit.Text = "C&lose"

            ' Word closes the document and quits before the file is read, so the reader gets the
            ' saved HTML.
            wdoc.Close()
            wapp.Quit()

            Dim reader As System.IO.StreamReader
            Dim body As String

            reader = New System.IO.StreamReader(FName)
            body = reader.ReadToEnd()
            reader.Close()

            Try
                ' Only the first item of the selection is changed; Save keeps the new body, then
                ' the temp file and Word's temp_files folder are removed.
                olsel.Item(1).htmlbody = body
                olsel.Item(1).save()
                Kill("c:\Temp\temp.htm")
                System.IO.Directory.Delete("C:\Temp\temp_files", True)

            Catch ex As Exception
                MsgBox("Active E-mail is closed or crupted," & vbNewLine & "Please try again.", vbCritical)
                ClearObject()
                GC.Collect()
                End
            End Try

        Catch ex As Exception
            End
        End Try

        ClearObject()
        GC.Collect()

        MsgBox("Conversion Completed.", vbInformation)

        End

    End Sub

    Private Sub btnexit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexit.Click
        ' Resume Next lets each cleanup step run even if Word was never started.
        On Error Resume Next
        skip = True
        MsgBox("Conversion aborted.", vbExclamation)
        wdoc.Close()
        wapp.Quit()
        If System.IO.File.Exists(FName) = True Then
            Kill("c:\Temp\temp.htm")
            System.IO.Directory.Delete("C:\Temp\temp_files", True)
        End If
        ClearObject()
        GC.Collect()
        End
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Focus()
    End Sub

    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' End inside the Try exits the process, so the trailing cleanup runs only when a step
        ' before it throws.
        Try
            If System.IO.File.Exists(FName) = True Then
                wdoc.Close()
                wapp.Quit()

                Kill("c:\Temp\temp.htm")
                System.IO.Directory.Delete("C:\Temp\temp_files", True)
            End If

            ClearObject()
            GC.Collect()

            End
        Catch ex As Exception

        End Try
        ClearObject()
        GC.Collect()
    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub
End Class
