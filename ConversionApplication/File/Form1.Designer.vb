Partial Class Form1
    Inherits System.Windows.Forms.Form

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

    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ConvertBtn As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents radioKhek As System.Windows.Forms.RadioButton
    Friend WithEvents radioABC As System.Windows.Forms.RadioButton
    Friend WithEvents radioLimon As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents engineLabel As System.Windows.Forms.Label
    Friend WithEvents radioABCZS As System.Windows.Forms.RadioButton
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents tbNonUniFile As System.Windows.Forms.TextBox
    Friend WithEvents tbUniFile As System.Windows.Forms.TextBox
    Friend WithEvents browseBtn As System.Windows.Forms.Button
    Friend WithEvents saveToBtn As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ConvertBtn = New System.Windows.Forms.Button()
        Me.label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.radioABCZS = New System.Windows.Forms.RadioButton()
        Me.radioKhek = New System.Windows.Forms.RadioButton()
        Me.radioABC = New System.Windows.Forms.RadioButton()
        Me.radioLimon = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.engineLabel = New System.Windows.Forms.Label()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.tbNonUniFile = New System.Windows.Forms.TextBox()
        Me.tbUniFile = New System.Windows.Forms.TextBox()
        Me.browseBtn = New System.Windows.Forms.Button()
        Me.saveToBtn = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ConvertBtn
        '
        Me.ConvertBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConvertBtn.Location = New System.Drawing.Point(16, 184)
        Me.ConvertBtn.Name = "ConvertBtn"
        Me.ConvertBtn.Size = New System.Drawing.Size(120, 32)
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
        Me.label1.Text = "Input Non-Unicode file"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 112)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(248, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Output Unicode File"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(128, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(368, 24)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Khmer Standardization(Unicode Conversion)"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.radioABCZS)
        Me.GroupBox1.Controls.Add(Me.radioKhek)
        Me.GroupBox1.Controls.Add(Me.radioABC)
        Me.GroupBox1.Controls.Add(Me.radioLimon)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(152, 160)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(416, 72)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Choose the Font of the document"
        '
        'radioABCZS
        '
        Me.radioABCZS.Location = New System.Drawing.Point(280, 32)
        Me.radioABCZS.Name = "radioABCZS"
        Me.radioABCZS.Size = New System.Drawing.Size(120, 24)
        Me.radioABCZS.TabIndex = 3
        Me.radioABCZS.Text = "ABC Zero SPACE"
        '
        'radioKhek
        '
        Me.radioKhek.Location = New System.Drawing.Point(168, 32)
        Me.radioKhek.Name = "radioKhek"
        Me.radioKhek.TabIndex = 2
        Me.radioKhek.Text = "Khek Engine"
        '
        'radioABC
        '
        Me.radioABC.Location = New System.Drawing.Point(88, 32)
        Me.radioABC.Name = "radioABC"
        Me.radioABC.TabIndex = 1
        Me.radioABC.Text = "ABC"
        '
        'radioLimon
        '
        Me.radioLimon.Checked = True
        Me.radioLimon.Location = New System.Drawing.Point(8, 32)
        Me.radioLimon.Name = "radioLimon"
        Me.radioLimon.TabIndex = 0
        Me.radioLimon.TabStop = True
        Me.radioLimon.Text = "Limon"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(92, 256)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(120, 16)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "You are using "
        '
        'engineLabel
        '
        Me.engineLabel.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.engineLabel.ForeColor = System.Drawing.Color.Coral
        Me.engineLabel.Location = New System.Drawing.Point(212, 256)
        Me.engineLabel.Name = "engineLabel"
        Me.engineLabel.Size = New System.Drawing.Size(272, 24)
        Me.engineLabel.TabIndex = 11
        '
        'tbNonUniFile
        '
        Me.tbNonUniFile.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbNonUniFile.Location = New System.Drawing.Point(24, 64)
        Me.tbNonUniFile.Name = "tbNonUniFile"
        Me.tbNonUniFile.Size = New System.Drawing.Size(248, 21)
        Me.tbNonUniFile.TabIndex = 12
        Me.tbNonUniFile.Text = ""
        '
        'tbUniFile
        '
        Me.tbUniFile.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbUniFile.Location = New System.Drawing.Point(24, 128)
        Me.tbUniFile.Name = "tbUniFile"
        Me.tbUniFile.Size = New System.Drawing.Size(248, 21)
        Me.tbUniFile.TabIndex = 13
        Me.tbUniFile.Text = ""
        '
        'browseBtn
        '
        Me.browseBtn.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.browseBtn.Location = New System.Drawing.Point(296, 64)
        Me.browseBtn.Name = "browseBtn"
        Me.browseBtn.TabIndex = 14
        Me.browseBtn.Text = "Browse"
        '
        'saveToBtn
        '
        Me.saveToBtn.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.saveToBtn.Location = New System.Drawing.Point(296, 128)
        Me.saveToBtn.Name = "saveToBtn"
        Me.saveToBtn.TabIndex = 15
        Me.saveToBtn.Text = "Save to"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 31)
        Me.ClientSize = New System.Drawing.Size(576, 285)
        Me.Controls.Add(Me.saveToBtn)
        Me.Controls.Add(Me.browseBtn)
        Me.Controls.Add(Me.tbUniFile)
        Me.Controls.Add(Me.tbNonUniFile)
        Me.Controls.Add(Me.engineLabel)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.ConvertBtn)
        Me.Font = New System.Drawing.Font("Limon S1", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "Form1"
        Me.Text = "Khmer Standardization(Unicode Conversion)"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
