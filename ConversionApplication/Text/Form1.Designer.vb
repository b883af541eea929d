Partial Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents unicodeTextArea As System.Windows.Forms.RichTextBox
    Friend WithEvents NonUnicodeTextArea As System.Windows.Forms.RichTextBox
    Friend WithEvents ConvertBtn As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents clearBtn As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents radioKhek As System.Windows.Forms.RadioButton
    Friend WithEvents radioABC As System.Windows.Forms.RadioButton
    Friend WithEvents radioLimon As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents engineLabel As System.Windows.Forms.Label
    Friend WithEvents radioABCZS As System.Windows.Forms.RadioButton
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.NonUnicodeTextArea = New System.Windows.Forms.RichTextBox
        Me.unicodeTextArea = New System.Windows.Forms.RichTextBox
        Me.ConvertBtn = New System.Windows.Forms.Button
        Me.label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.clearBtn = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.radioABCZS = New System.Windows.Forms.RadioButton
        Me.radioKhek = New System.Windows.Forms.RadioButton
        Me.radioABC = New System.Windows.Forms.RadioButton
        Me.radioLimon = New System.Windows.Forms.RadioButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.engineLabel = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'NonUnicodeTextArea
        '
        Me.NonUnicodeTextArea.Font = New System.Drawing.Font("Limon S1", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NonUnicodeTextArea.Location = New System.Drawing.Point(8, 64)
        Me.NonUnicodeTextArea.Name = "NonUnicodeTextArea"
        Me.NonUnicodeTextArea.Size = New System.Drawing.Size(448, 120)
        Me.NonUnicodeTextArea.TabIndex = 0
        Me.NonUnicodeTextArea.Text = ""
        '
        'unicodeTextArea
        '
        Me.unicodeTextArea.Font = New System.Drawing.Font("Khmer Kep", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.unicodeTextArea.Location = New System.Drawing.Point(8, 302)
        Me.unicodeTextArea.Name = "unicodeTextArea"
        Me.unicodeTextArea.Size = New System.Drawing.Size(448, 120)
        Me.unicodeTextArea.TabIndex = 1
        Me.unicodeTextArea.Text = ""
        '
        'ConvertBtn
        '
        Me.ConvertBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConvertBtn.Location = New System.Drawing.Point(8, 248)
        Me.ConvertBtn.Name = "ConvertBtn"
        Me.ConvertBtn.Size = New System.Drawing.Size(128, 26)
        Me.ConvertBtn.TabIndex = 2
        Me.ConvertBtn.Text = "Convert to Unicode"
        '
        'label1
        '
        Me.label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.Location = New System.Drawing.Point(8, 40)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(208, 16)
        Me.label1.TabIndex = 3
        Me.label1.Text = "Non-Unicode Text Content:"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 279)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(176, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Unicode Content:"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(56, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(368, 24)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Khmer Standardization (Unicode Conversion)"
        '
        'clearBtn
        '
        Me.clearBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        Me.clearBtn.Location = New System.Drawing.Point(312, 248)
        Me.clearBtn.Name = "clearBtn"
        Me.clearBtn.Size = New System.Drawing.Size(128, 26)
        Me.clearBtn.TabIndex = 8
        Me.clearBtn.Text = "Clear All"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.radioABCZS)
        Me.GroupBox1.Controls.Add(Me.radioKhek)
        Me.GroupBox1.Controls.Add(Me.radioABC)
        Me.GroupBox1.Controls.Add(Me.radioLimon)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(0, 192)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(448, 48)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Choose Font"
        '
        'radioABCZS
        '
        Me.radioABCZS.Location = New System.Drawing.Point(320, 21)
        Me.radioABCZS.Name = "radioABCZS"
        Me.radioABCZS.Size = New System.Drawing.Size(120, 24)
        Me.radioABCZS.TabIndex = 3
        Me.radioABCZS.Text = "ABC Zero SPACE"
        '
        'radioKhek
        '
        Me.radioKhek.Location = New System.Drawing.Point(216, 21)
        Me.radioKhek.Name = "radioKhek"
        Me.radioKhek.Size = New System.Drawing.Size(88, 24)
        Me.radioKhek.TabIndex = 2
        Me.radioKhek.Text = "Khek"
        '
        'radioABC
        '
        Me.radioABC.Location = New System.Drawing.Point(112, 21)
        Me.radioABC.Name = "radioABC"
        Me.radioABC.Size = New System.Drawing.Size(88, 24)
        Me.radioABC.TabIndex = 1
        Me.radioABC.Text = "ABC"
        '
        'radioLimon
        '
        Me.radioLimon.Checked = True
        Me.radioLimon.Location = New System.Drawing.Point(8, 21)
        Me.radioLimon.Name = "radioLimon"
        Me.radioLimon.Size = New System.Drawing.Size(96, 24)
        Me.radioLimon.TabIndex = 0
        Me.radioLimon.TabStop = True
        Me.radioLimon.Text = "Limon"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        Me.Label4.Location = New System.Drawing.Point(16, 440)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 16)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "You are using:  "
        '
        'engineLabel
        '
        Me.engineLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        Me.engineLabel.Location = New System.Drawing.Point(131, 440)
        Me.engineLabel.Name = "engineLabel"
        Me.engineLabel.Size = New System.Drawing.Size(304, 16)
        Me.engineLabel.TabIndex = 11
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 31)
        Me.ClientSize = New System.Drawing.Size(464, 477)
        Me.Controls.Add(Me.engineLabel)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.clearBtn)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.ConvertBtn)
        Me.Controls.Add(Me.unicodeTextArea)
        Me.Controls.Add(Me.NonUnicodeTextArea)
        Me.Font = New System.Drawing.Font("Limon S1", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "Form1"
        Me.Text = "Khmer Standardization (Unicode Conversion)"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
