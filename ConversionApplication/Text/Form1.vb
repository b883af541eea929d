''' <summary>
''' Lets the user type text in the input box, pick its font with radio buttons, and convert it
''' through a ConversionAssembly.ConversionController. The form keeps one FormatString and one
''' controller as fields. Each font handler writes a font name into that FormatString.
''' ConvertBtn_Click copies the typed text into it, calls toUnicode, and shows the returned sentence
''' in unicodeTextArea. Clearing empties both boxes and the stored sentence but keeps the chosen
''' font name.
''' </summary>
Public Class Form1

    Public Shared Sub Main()
        Application.Run(New Form1())
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Every conversion reuses this one FormatString. Its font name starts as "limon S1", in
    ''' lowercase unlike the name the Limon handler sets, and stays that way until a font radio
    ''' button changes it.
    ''' </summary>
    Dim input As New ConversionAssembly.FormatString("", "limon S1")
    Dim cc As New ConversionAssembly.ConversionController

    Private Sub loadbtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cc = New ConversionAssembly.ConversionController
        ConvertBtn.Enabled = True
    End Sub

    Private Sub ConvertBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConvertBtn.Click
        ' The text is copied into the shared input just before the call, so toUnicode gets the
        ' current box contents together with the font name that a radio handler set last.
        input.sentence = NonUnicodeTextArea.Text
        Dim resultString As ConversionAssembly.FormatString = cc.toUnicode(input)
        unicodeTextArea.Text = resultString.sentence
    End Sub

    Private Sub clearBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clearBtn.Click
        unicodeTextArea.Text = ""
        NonUnicodeTextArea.Text = ""
        input.sentence = ""
    End Sub

    ''' <summary>
    ''' Each font handler keeps three things matched: the input box's 20-point font, the engine
    ''' label and input.fontName.
    ''' </summary>
    Private Sub radioLimon_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioLimon.CheckedChanged
        NonUnicodeTextArea.Font = New Font("Limon S1", 20, FontStyle.Regular, GraphicsUnit.Point, 0)
        engineLabel.Text = "Limon Engine"
        input.fontName = "Limon S1"
    End Sub

    Private Sub radioABC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioABC.CheckedChanged
        NonUnicodeTextArea.Font = New Font("ABC-FANCY-01", 20, FontStyle.Regular, GraphicsUnit.Point, 0)
        engineLabel.Text = "ABC Engine"
        input.fontName = "ABC-FANCY-01"
    End Sub

    Private Sub radioKhek_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioKhek.CheckedChanged
        NonUnicodeTextArea.Font = New Font("Khek Anlongvill", 20, FontStyle.Regular, GraphicsUnit.Point, 0)
        engineLabel.Text = "Khek Engine"
        input.fontName = "Khek Anlongvill"
    End Sub

    Private Sub radioABCZS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioABCZS.CheckedChanged
        NonUnicodeTextArea.Font = New Font("ABC-FANCY-01A", 20, FontStyle.Regular, GraphicsUnit.Point, 0)
        engineLabel.Text = "ABC Zero Space Engine"
        input.fontName = "ABC-FANCY-01A"
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub unicodeTextArea_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles unicodeTextArea.TextChanged

    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click

    End Sub
End Class
