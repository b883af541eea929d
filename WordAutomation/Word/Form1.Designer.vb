Partial Class Form1
    Inherits System.Windows.Forms.Form

    ' Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents btnSaveAs As System.Windows.Forms.Button
    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents PBar As System.Windows.Forms.ProgressBar
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents txtSaveAs As System.Windows.Forms.TextBox
    Friend WithEvents txtBrowse As System.Windows.Forms.TextBox
    Friend WithEvents lblFont As System.Windows.Forms.Label
    Friend WithEvents lblPart As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.btnSaveAs = New System.Windows.Forms.Button
        Me.btnConvert = New System.Windows.Forms.Button
        Me.PBar = New System.Windows.Forms.ProgressBar
        Me.OFD = New System.Windows.Forms.OpenFileDialog
        Me.SFD = New System.Windows.Forms.SaveFileDialog
        Me.txtSaveAs = New System.Windows.Forms.TextBox
        Me.txtBrowse = New System.Windows.Forms.TextBox
        Me.lblFont = New System.Windows.Forms.Label
        Me.lblPart = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(280, 38)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.TabIndex = 2
        Me.btnBrowse.Text = "Browse"
        '
        'btnSaveAs
        '
        Me.btnSaveAs.Location = New System.Drawing.Point(280, 70)
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.TabIndex = 3
        Me.btnSaveAs.Text = "Save As"
        '
        'btnConvert
        '
        Me.btnConvert.Location = New System.Drawing.Point(88, 99)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(184, 23)
        Me.btnConvert.TabIndex = 4
        Me.btnConvert.Text = "Convert to Unicode"
        '
        'PBar
        '
        Me.PBar.Location = New System.Drawing.Point(8, 128)
        Me.PBar.Name = "PBar"
        Me.PBar.Size = New System.Drawing.Size(344, 16)
        Me.PBar.TabIndex = 5
        '
        'txtSaveAs
        '
        Me.txtSaveAs.BackColor = System.Drawing.Color.White
        Me.txtSaveAs.Location = New System.Drawing.Point(8, 72)
        Me.txtSaveAs.Name = "txtSaveAs"
        Me.txtSaveAs.ReadOnly = True
        Me.txtSaveAs.Size = New System.Drawing.Size(264, 20)
        Me.txtSaveAs.TabIndex = 6
        Me.txtSaveAs.Text = ""
        '
        'txtBrowse
        '
        Me.txtBrowse.BackColor = System.Drawing.Color.White
        Me.txtBrowse.Location = New System.Drawing.Point(8, 40)
        Me.txtBrowse.Name = "txtBrowse"
        Me.txtBrowse.ReadOnly = True
        Me.txtBrowse.Size = New System.Drawing.Size(264, 20)
        Me.txtBrowse.TabIndex = 7
        Me.txtBrowse.Text = ""
        '
        'lblFont
        '
        Me.lblFont.AutoSize = True
        Me.lblFont.Location = New System.Drawing.Point(176, 152)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(0, 16)
        Me.lblFont.TabIndex = 8
        '
        'lblPart
        '
        Me.lblPart.AutoSize = True
        Me.lblPart.Location = New System.Drawing.Point(88, 152)
        Me.lblPart.Name = "lblPart"
        Me.lblPart.Size = New System.Drawing.Size(0, 16)
        Me.lblPart.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 152)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 16)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Converting:"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(360, 176)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblPart)
        Me.Controls.Add(Me.lblFont)
        Me.Controls.Add(Me.txtBrowse)
        Me.Controls.Add(Me.txtSaveAs)
        Me.Controls.Add(Me.PBar)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.btnSaveAs)
        Me.Controls.Add(Me.btnBrowse)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Word Khmer Standardization"
        Me.ResumeLayout(False)

    End Sub

End Class
