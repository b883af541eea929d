Imports Microsoft.Office.Interop
Partial Public Class Form1

    Public Shared ConvertToUnicode As New ConversionAssembly.ConversionController

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim xlApp As Excel.Application
    Dim xlBook As Excel.Workbook
    Dim xlSheet As Excel.Worksheet
    Dim msg As String
    ''' <summary>
    ''' Starts as Yes, so when no Excel instance was found the visibility prompt is skipped and
    ''' conversion goes ahead.
    ''' </summary>
    Dim response As MsgBoxResult = MsgBoxResult.Yes

    ' Start Program
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New Form1)
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        OFD.Filter = "Excel files(*.XLS)|*.XLS|(*.XL*)|*.XL*|(*.XLT)|*.XLT|" & _
               "HTML Files(*.HTML)|*.HTML|(*.HTM)|*.HTM|(*.MHT)|*.MHT|(*.MHTML)|*.MHTML|" & _
               "XML Files(*.XML)|*.XML|(*.XLA)|*.XLA|(*.XLM)|*.XLM|(*.XLC)|*.XLC|(*.XLW)|" & _
               "*.XLW|(*.ODC)|*.ODC|(*.UXDC)|*.UXDC|TEXT FILES(*.TXT)|*.TXT|(*.MDB)|*.MDB|" & _
               "(*.Mde)|*.Mde|(*.XLT)|*.XLT|(*.dBF)|*.dBF|(*.XLA)|*.XLA|(*.XLL)|*.XLL"

        OFD.ShowDialog()
        If OFD.FileName <> "" Then
            txtBrowse.Text = OFD.FileName
            ' The suffix goes before the last dot, so "C:\data\book.xls" becomes
            ' "C:\data\book(Unicode).xls". A name with no dot gives index -1, and Insert throws.
            txtSaveAs.Text = txtBrowse.Text.Insert(txtBrowse.Text.LastIndexOf("."), "(Unicode)")
        End If
    End Sub

    Private Sub btnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        SFD.Filter = "Excel Files(*.XLS)|*.XLS"
        SFD.ShowDialog()
        txtSaveAs.Text = SFD.FileName
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' GetObject with no path raises an error when no Excel instance is running. The empty
            ' Catch then leaves xlApp as Nothing, and Convert starts its own instance.
            If GetObject(, "excel.Application") Is Nothing = False Then
                xlApp = GetObject(, "excel.Application")
                xlBook = xlApp.ActiveWorkbook
                If xlBook Is Nothing = False Then
                    xlSheet = xlBook.ActiveSheet
                    ' A workbook that was never saved has no path, so its FullName equals its
                    ' Name. Only a workbook saved to disk is offered for conversion.
                    If xlBook.Name <> xlBook.FullName Then
                        txtBrowse.Text = xlBook.FullName
                        txtSaveAs.Text = txtBrowse.Text.Insert(txtBrowse.Text.LastIndexOf("."), "(Unicode)")
                    Else
                        MsgBox("The active work book [" & xlBook.FullName & "] is not saved." & ControlChars.NewLine & _
                        "Please save the work book before converting.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Excel Khmer Standardization")
                        xlBook = Nothing
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click
        Dim aBook As Excel.Workbook
        Dim flag As Boolean = False

        ' Check all conditions before converting
        ' Make sure there are work book to conver and the save as path is choosen

        On Error GoTo ConvertFailed
        If txtBrowse.Text = "" Then
            MsgBox("There is no work book to convert," & ControlChars.NewLine & _
            "Please browse the work book to convert.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Excel Khmer Standardization")
            Exit Sub
        End If
        If txtSaveAs.Text = "" Then
            MsgBox("Please select the path to save the converted work book.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Excel Khmer Standardization")
            Exit Sub
        End If

        ' Check if Excel Application is running and if it is running, then if the 
        ' Visible property is false OR not.

        If xlApp Is Nothing = False Then
            msg = "Excel application will not be visible during conversion process. Do you want to proceed?"
            response = MsgBox(msg, MsgBoxStyle.YesNo, "Excel Khmer Standardization")
        End If
        If response = MsgBoxResult.No Then
            Exit Sub
        Else
            If xlApp Is Nothing Then            ' Excel Application Is nothing

                ' An Excel instance created through automation is not visible until Visible is
                ' set.
                xlApp = New Excel.ApplicationClass
                xlBook = xlApp.Workbooks.Open(txtBrowse.Text)
                xlSheet = xlBook.ActiveSheet
            Else            ' Excel Application is running
                xlApp = GetObject(, "excel.application")
                ' Check if the work book to convert if is already opened
                For Each aBook In xlApp.Workbooks
                    If aBook.FullName = txtBrowse.Text Then
                        flag = True
                        xlSheet = aBook.ActiveSheet
                        Exit For
                    End If
                Next
                ' aBook holds the matching workbook only when the loop left through Exit For.
                ' Otherwise it is Nothing and is replaced by the Open below.
                xlBook = aBook
                If flag = False Then
                    ' the work book is not open yet, then open it
                    xlBook = xlApp.Workbooks.Open(txtBrowse.Text)
                End If
            End If
            ' Check if the saveas file is already open then close it, unless it is the source
            For Each aBook In xlApp.Workbooks
                If aBook.FullName = txtSaveAs.Text And txtSaveAs.Text <> txtBrowse.Text Then
                    aBook.Close()
                    Exit For
                End If
            Next
            ' Check if the file with same name as the saveas already exists or not
            If IO.File.Exists(txtSaveAs.Text) = True Then
                msg = "The file [" & txtSaveAs.Text & "] is already exist" & ControlChars.NewLine & _
                "Do you want to overwrite?"
                response = MsgBox(msg, MsgBoxStyle.YesNo, "Excel Khmer Standardization")
                If response = MsgBoxResult.No Then
                    txtSaveAs.Text = ""
                    Exit Sub
                Else
                    xlBook.SaveAs(txtSaveAs.Text)
                End If
            Else
                xlBook.SaveAs(txtSaveAs.Text)
            End If

            ' This matches the warning shown before conversion. Visible is set back to True after
            ' the completion message.
            xlApp.Visible = False
            ' Open the work book saved as file
            xlBook = xlApp.Workbooks.Open(txtSaveAs.Text)
            ' Active cell A1 in the converted work book
            xlApp.Range("A1").Activate()

            funcshape.ConvertShape(xlApp, Me)
            component.ConvertCells(xlApp, Me)

            MsgBox("Conversion completed!", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Excel Khmer Standardization")
            xlApp.Visible = True
            xlApp.ScreenUpdating = True
            ' Activate worksheet 1 before save and quit
            xlBook.Worksheets(1).Activate()
            ' Save the converted work book
            xlBook.Save()

            txtBrowse.Text = ""
            txtSaveAs.Text = ""
            ' Resets the bar, whose Maximum is 1000, for the next conversion.
            PBar.Value = 0
        End If
        Exit Sub
ConvertFailed:
        ' A workbook that can't be opened, saved or converted is reported, not shown as done.
        MsgBox(Err.Description, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Excel Khmer Standardization")
    End Sub

    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            component.skip = True
            If xlBook Is Nothing = False AndAlso xlBook.Name = xlBook.FullName Then xlBook.Save()
            If xlApp Is Nothing = False Then xlApp.Visible = True
            xlSheet = Nothing
            xlBook = Nothing
            xlApp = Nothing
            ' Releasing the references and collecting lets the COM wrappers let go of Excel before
            ' End stops the process.
            GC.Collect()
            End

        Catch ex As Exception
        End Try
    End Sub

End Class
