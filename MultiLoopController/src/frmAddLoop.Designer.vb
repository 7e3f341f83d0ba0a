<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddLoop
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddLoop))
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtLpName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtUnits = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.optDO = New System.Windows.Forms.RadioButton
        Me.optPH = New System.Windows.Forms.RadioButton
        Me.optVS420 = New System.Windows.Forms.RadioButton
        Me.optVS05 = New System.Windows.Forms.RadioButton
        Me.optAnalog = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtSPHigh = New System.Windows.Forms.TextBox
        Me.txtSPLow = New System.Windows.Forms.TextBox
        Me.txtNorm = New System.Windows.Forms.TextBox
        Me.txtIGain = New System.Windows.Forms.TextBox
        Me.txtPGain = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnRmv = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.opt420 = New System.Windows.Forms.RadioButton
        Me.opt5V = New System.Windows.Forms.RadioButton
        Me.cmbOutDev = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbInDev = New System.Windows.Forms.ComboBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(54, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Loop Name:"
        '
        'txtLpName
        '
        Me.txtLpName.Location = New System.Drawing.Point(135, 25)
        Me.txtLpName.Name = "txtLpName"
        Me.txtLpName.Size = New System.Drawing.Size(90, 20)
        Me.txtLpName.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(268, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(34, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Units:"
        '
        'txtUnits
        '
        Me.txtUnits.BackColor = System.Drawing.Color.LightGray
        Me.txtUnits.Location = New System.Drawing.Point(308, 24)
        Me.txtUnits.Name = "txtUnits"
        Me.txtUnits.ReadOnly = True
        Me.txtUnits.Size = New System.Drawing.Size(64, 20)
        Me.txtUnits.TabIndex = 3
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optDO)
        Me.GroupBox1.Controls.Add(Me.optPH)
        Me.GroupBox1.Controls.Add(Me.optVS420)
        Me.GroupBox1.Controls.Add(Me.optVS05)
        Me.GroupBox1.Controls.Add(Me.optAnalog)
        Me.GroupBox1.Location = New System.Drawing.Point(43, 86)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(224, 216)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Loop Type"
        '
        'optDO
        '
        Me.optDO.AutoSize = True
        Me.optDO.Location = New System.Drawing.Point(30, 163)
        Me.optDO.Name = "optDO"
        Me.optDO.Size = New System.Drawing.Size(41, 17)
        Me.optDO.TabIndex = 4
        Me.optDO.TabStop = True
        Me.optDO.Text = "DO"
        Me.optDO.UseVisualStyleBackColor = True
        Me.optDO.Visible = False
        '
        'optPH
        '
        Me.optPH.AutoSize = True
        Me.optPH.Location = New System.Drawing.Point(30, 130)
        Me.optPH.Name = "optPH"
        Me.optPH.Size = New System.Drawing.Size(39, 17)
        Me.optPH.TabIndex = 3
        Me.optPH.TabStop = True
        Me.optPH.Text = "pH"
        Me.optPH.UseVisualStyleBackColor = True
        Me.optPH.Visible = False
        '
        'optVS420
        '
        Me.optVS420.AutoSize = True
        Me.optVS420.Location = New System.Drawing.Point(30, 98)
        Me.optVS420.Name = "optVS420"
        Me.optVS420.Size = New System.Drawing.Size(108, 17)
        Me.optVS420.TabIndex = 2
        Me.optVS420.TabStop = True
        Me.optVS420.Text = "VS Pump 4-20mA"
        Me.optVS420.UseVisualStyleBackColor = True
        '
        'optVS05
        '
        Me.optVS05.AutoSize = True
        Me.optVS05.Location = New System.Drawing.Point(30, 66)
        Me.optVS05.Name = "optVS05"
        Me.optVS05.Size = New System.Drawing.Size(94, 17)
        Me.optVS05.TabIndex = 1
        Me.optVS05.TabStop = True
        Me.optVS05.Text = "VS Pump 0-5V"
        Me.optVS05.UseVisualStyleBackColor = True
        '
        'optAnalog
        '
        Me.optAnalog.AutoSize = True
        Me.optAnalog.Location = New System.Drawing.Point(30, 34)
        Me.optAnalog.Name = "optAnalog"
        Me.optAnalog.Size = New System.Drawing.Size(116, 17)
        Me.optAnalog.TabIndex = 0
        Me.optAnalog.TabStop = True
        Me.optAnalog.Text = "Aux Analog Device"
        Me.optAnalog.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtSPHigh)
        Me.GroupBox2.Controls.Add(Me.txtSPLow)
        Me.GroupBox2.Controls.Add(Me.txtNorm)
        Me.GroupBox2.Controls.Add(Me.txtIGain)
        Me.GroupBox2.Controls.Add(Me.txtPGain)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Location = New System.Drawing.Point(462, 86)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(199, 216)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Control Settings"
        Me.GroupBox2.Visible = False
        '
        'txtSPHigh
        '
        Me.txtSPHigh.Location = New System.Drawing.Point(108, 162)
        Me.txtSPHigh.Name = "txtSPHigh"
        Me.txtSPHigh.Size = New System.Drawing.Size(68, 20)
        Me.txtSPHigh.TabIndex = 9
        '
        'txtSPLow
        '
        Me.txtSPLow.Location = New System.Drawing.Point(108, 129)
        Me.txtSPLow.Name = "txtSPLow"
        Me.txtSPLow.Size = New System.Drawing.Size(68, 20)
        Me.txtSPLow.TabIndex = 8
        '
        'txtNorm
        '
        Me.txtNorm.Location = New System.Drawing.Point(108, 95)
        Me.txtNorm.Name = "txtNorm"
        Me.txtNorm.Size = New System.Drawing.Size(68, 20)
        Me.txtNorm.TabIndex = 7
        '
        'txtIGain
        '
        Me.txtIGain.Location = New System.Drawing.Point(108, 63)
        Me.txtIGain.Name = "txtIGain"
        Me.txtIGain.Size = New System.Drawing.Size(68, 20)
        Me.txtIGain.TabIndex = 6
        '
        'txtPGain
        '
        Me.txtPGain.Location = New System.Drawing.Point(108, 31)
        Me.txtPGain.Name = "txtPGain"
        Me.txtPGain.Size = New System.Drawing.Size(70, 20)
        Me.txtPGain.TabIndex = 5
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(24, 165)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(73, 13)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = "SP High Limit:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(24, 132)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(71, 13)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "SP Low Limit:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(24, 98)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(65, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Norm.Const."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(24, 66)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(35, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "IGain:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(24, 34)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "PGain:"
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(355, 348)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(91, 22)
        Me.btnAdd.TabIndex = 10
        Me.btnAdd.Text = "Add Loop"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnRmv
        '
        Me.btnRmv.Location = New System.Drawing.Point(462, 348)
        Me.btnRmv.Name = "btnRmv"
        Me.btnRmv.Size = New System.Drawing.Size(91, 22)
        Me.btnRmv.TabIndex = 11
        Me.btnRmv.Text = "Remove Loop"
        Me.btnRmv.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(570, 348)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(91, 22)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cmbFormat
        '
        Me.cmbFormat.FormattingEnabled = True
        Me.cmbFormat.Location = New System.Drawing.Point(505, 24)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(89, 21)
        Me.cmbFormat.TabIndex = 13
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(420, 27)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(79, 13)
        Me.Label10.TabIndex = 14
        Me.Label10.Text = "Display Format:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.opt420)
        Me.GroupBox3.Controls.Add(Me.opt5V)
        Me.GroupBox3.Controls.Add(Me.cmbOutDev)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.cmbInDev)
        Me.GroupBox3.Location = New System.Drawing.Point(355, 86)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(246, 215)
        Me.GroupBox3.TabIndex = 15
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Device Assignments"
        '
        'opt420
        '
        Me.opt420.AutoSize = True
        Me.opt420.Location = New System.Drawing.Point(76, 188)
        Me.opt420.Name = "opt420"
        Me.opt420.Size = New System.Drawing.Size(61, 17)
        Me.opt420.TabIndex = 14
        Me.opt420.TabStop = True
        Me.opt420.Text = "4-20mA"
        Me.opt420.UseVisualStyleBackColor = True
        Me.opt420.Visible = False
        '
        'opt5V
        '
        Me.opt5V.AutoSize = True
        Me.opt5V.Location = New System.Drawing.Point(76, 165)
        Me.opt5V.Name = "opt5V"
        Me.opt5V.Size = New System.Drawing.Size(47, 17)
        Me.opt5V.TabIndex = 13
        Me.opt5V.TabStop = True
        Me.opt5V.Text = "0-5V"
        Me.opt5V.UseVisualStyleBackColor = True
        Me.opt5V.Visible = False
        '
        'cmbOutDev
        '
        Me.cmbOutDev.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOutDev.FormattingEnabled = True
        Me.cmbOutDev.Location = New System.Drawing.Point(60, 135)
        Me.cmbOutDev.Name = "cmbOutDev"
        Me.cmbOutDev.Size = New System.Drawing.Size(149, 21)
        Me.cmbOutDev.TabIndex = 12
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(26, 119)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(79, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Output Device:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(26, 53)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(71, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Input Device:"
        '
        'cmbInDev
        '
        Me.cmbInDev.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInDev.FormattingEnabled = True
        Me.cmbInDev.Location = New System.Drawing.Point(60, 69)
        Me.cmbInDev.Name = "cmbInDev"
        Me.cmbInDev.Size = New System.Drawing.Size(149, 21)
        Me.cmbInDev.TabIndex = 9
        '
        'frmAddLoop
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(689, 415)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.cmbFormat)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnRmv)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtUnits)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtLpName)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAddLoop"
        Me.Text = "Loop Setup"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtLpName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtUnits As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optAnalog As System.Windows.Forms.RadioButton
    Friend WithEvents optDO As System.Windows.Forms.RadioButton
    Friend WithEvents optPH As System.Windows.Forms.RadioButton
    Friend WithEvents optVS420 As System.Windows.Forms.RadioButton
    Friend WithEvents optVS05 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtSPHigh As System.Windows.Forms.TextBox
    Friend WithEvents txtSPLow As System.Windows.Forms.TextBox
    Friend WithEvents txtNorm As System.Windows.Forms.TextBox
    Friend WithEvents txtIGain As System.Windows.Forms.TextBox
    Friend WithEvents txtPGain As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnRmv As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbOutDev As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbInDev As System.Windows.Forms.ComboBox
    Friend WithEvents opt420 As System.Windows.Forms.RadioButton
    Friend WithEvents opt5V As System.Windows.Forms.RadioButton
End Class
