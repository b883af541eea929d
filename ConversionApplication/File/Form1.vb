' Reads a text file, passes its text through a ConversionAssembly controller and writes the
' Unicode result to a second file. The radio buttons set the font name on one shared FormatString
' field, so the choice made before pressing Convert is the one the controller sees. Browse fills
' both path boxes and derives the output name from the source, while Save To changes only the
' output path. Read and write failures are reported by message box instead of being thrown.
Imports System.IO
Imports ConversionAssembly
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private graphF As String
    Private limonF As String
    Private abcF As String
    Private khekF As String
    ''' <summary>
    ''' Kept for the form's lifetime: the radio handlers change its fontName and ConvertBtn_Click
    ''' replaces its sentence on each run, so both persist between conversions.
    ''' </summary>
    Private input As New ConversionAssembly.FormatString("", "limon S1")
    Private cc As New ConversionAssembly.ConversionController
    Private Sub loadbtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Swaps in a fresh controller and enables the Convert button.
        cc = New ConversionAssembly.ConversionController
        ConvertBtn.Enabled = True
    End Sub
    Private Function getFileContent(ByVal fileName As String) As String
        Dim sr As StreamReader
        Dim output As String
        ' Any failure in opening or reading is caught and turned into an empty string, which the
        ' caller treats as nothing to convert.
        Try
            sr = File.OpenText(fileName)
            output = sr.ReadToEnd()
            sr.Close()
            Return output
        Catch
            MsgBox("The source file does not exist..")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' A failure is reported here by message box and returns False to the caller.
    ''' </summary>
    Private Function writeToFile(ByVal fileWrite As String, ByVal output As String) As Boolean
        Try
            Dim sw As New StreamWriter(fileWrite)
            sw.Write(output)
            sw.Close()
            Return True
        Catch
            MsgBox("The destination file does not exist...")
            Return False
        End Try
    End Function
    Private Function checkFilesExist() As Boolean
        If OpenFileDialog2.CheckFileExists = False Then
            MsgBox("The source file does not exists.")
            Return False
        Else
            If SaveFileDialog1.CheckFileExists = False Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    Private Sub ConvertBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConvertBtn.Click
        ' The source path is whatever the box holds, whether typed or chosen through Browse.
        input.sentence = getFileContent(tbNonUniFile.Text)

        ' An empty result covers both a read failure, which is already reported, and an empty
        ' file, which is skipped with no message.
        If input.sentence <> "" Then
            Dim output As ConversionAssembly.FormatString = cc.toUnicode(input)
            ' The success message appears only when writeToFile returns True, and the target file
            ' is created or overwritten.
            If writeToFile(tbUniFile.Text, output.sentence) Then MsgBox("Convert successful...")
        End If
    End Sub
    ''' <summary>
    ''' Each radio handler sets the label and the font name that toUnicode later receives inside
    ''' input.
    ''' </summary>
    Private Sub radioLimon_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioLimon.CheckedChanged
        engineLabel.Text = "Limon Engine"
        input.fontName = "Limon S1"
    End Sub

    Private Sub radioABC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioABC.CheckedChanged
        engineLabel.Text = "ABC Engine"
        input.fontName = "ABC-FANCY-01"
    End Sub
    Private Sub radioKhek_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioKhek.CheckedChanged
        engineLabel.Text = "Khek Engine"
        input.fontName = "Khek Anlongvill"
    End Sub
    Private Sub radioABCZS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioABCZS.CheckedChanged
        engineLabel.Text = "ABC Zero Space Engine"
        input.fontName = "ABC-FANCY-01A"
    End Sub


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Shows the default engine at start, matching the Limon font that the input field begins
        ' with.
        engineLabel.Text = "Limon engine"
    End Sub

    Private Function getPathWithoutExtension(ByVal filename As String) As String
        Dim deli As String
        Dim words As String() = Nothing
        deli = "."
        ' Only the text before the last dot is kept. For example, "C:\docs.v2\a.txt" gives
        ' "C:\docs.v2\a".
        words = filename.Split(deli)
        ' With no dot, Split yields one part and Math.Max keeps it, so "C:\a" comes back
        ' unchanged.
        Return String.Join(deli, words, 0, Math.Max(1, words.Length - 1))
    End Function
    Private Sub browseBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles browseBtn.Click

        Dim path As String = tbNonUniFile.Text

        If tbNonUniFile.Text <> "" Then
            ' A second character of ":" marks a drive-rooted path such as "C:\x.txt", which then
            ' seeds the dialog's starting folder.
            If path.Length > 1 AndAlso path(1) = ":" Then
                OpenFileDialog2.InitialDirectory = path
            End If
        End If
        OpenFileDialog2.Filter = "txt files (*.txt)|*.txt"
        If OpenFileDialog2.ShowDialog() = Windows.Forms.DialogResult.OK Then
            tbNonUniFile.Text = OpenFileDialog2.FileName
            ' The output name is derived from the source, so "D:\k.txt" gives "D:\k(Unicode).txt".
            tbUniFile.Text = getPathWithoutExtension(OpenFileDialog2.FileName) & "(Unicode).txt"
        End If

    End Sub

    Private Sub saveToBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles saveToBtn.Click

        Dim previousFile As String
        SaveFileDialog1.Filter = "txt files (*.txt)|*.txt"
        If tbUniFile.Text <> "" Then
            previousFile = tbUniFile.Text
            SaveFileDialog1.InitialDirectory = tbUniFile.Text
        End If

        ' On Cancel the box gets back the path it held before. If it was empty, previousFile is
        ' still Nothing and the box stays empty.
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
            tbUniFile.Text = previousFile
        Else
            tbUniFile.Text = SaveFileDialog1.FileName
        End If
    End Sub
End Class
