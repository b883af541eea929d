<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnconvert As System.Windows.Forms.Button
    Friend WithEvents btnexit As System.Windows.Forms.Button
    Friend WithEvents PBar As System.Windows.Forms.ProgressBar

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnconvert = New System.Windows.Forms.Button
        Me.btnexit = New System.Windows.Forms.Button
        Me.PBar = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'btnconvert
        '
        Me.btnconvert.BackColor = System.Drawing.SystemColors.Control
        Me.btnconvert.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.btnconvert.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnconvert.ForeColor = System.Drawing.Color.DarkBlue
        Me.btnconvert.Location = New System.Drawing.Point(72, 48)
        Me.btnconvert.Name = "btnconvert"
        Me.btnconvert.TabIndex = 0
        Me.btnconvert.Text = "&Convert"
        '
        'btnexit
        '
        Me.btnexit.BackColor = System.Drawing.SystemColors.Control
        Me.btnexit.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.btnexit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnexit.ForeColor = System.Drawing.Color.DarkBlue
        Me.btnexit.Location = New System.Drawing.Point(176, 48)
        Me.btnexit.Name = "btnexit"
        Me.btnexit.TabIndex = 3
        Me.btnexit.Text = "Cancel"
        '
        'PBar
        '
        Me.PBar.Location = New System.Drawing.Point(8, 80)
        Me.PBar.Name = "PBar"
        Me.PBar.Size = New System.Drawing.Size(288, 16)
        Me.PBar.TabIndex = 7
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(298, 112)
        Me.Controls.Add(Me.PBar)
        Me.Controls.Add(Me.btnexit)
        Me.Controls.Add(Me.btnconvert)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Outlook Khmer Standardization"
        Me.ResumeLayout(False)

    End Sub
End Class
