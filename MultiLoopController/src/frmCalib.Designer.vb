<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmCalib
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCalib))
        Me.OK_Button = New System.Windows.Forms.Button
        Me.txtPV = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnSetSpan = New System.Windows.Forms.Button
        Me.txtSpan = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.btnSetZero = New System.Windows.Forms.Button
        Me.txtZero = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtRawVal = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(358, 286)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(79, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Close"
        '
        'txtPV
        '
        Me.txtPV.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPV.Location = New System.Drawing.Point(137, 62)
        Me.txtPV.Name = "txtPV"
        Me.txtPV.ReadOnly = True
        Me.txtPV.Size = New System.Drawing.Size(87, 20)
        Me.txtPV.TabIndex = 19
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(55, 65)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Present Value:"
        '
        'btnSetSpan
        '
        Me.btnSetSpan.Location = New System.Drawing.Point(260, 139)
        Me.btnSetSpan.Name = "btnSetSpan"
        Me.btnSetSpan.Size = New System.Drawing.Size(79, 23)
        Me.btnSetSpan.TabIndex = 17
        Me.btnSetSpan.Text = "Set Span"
        Me.btnSetSpan.UseVisualStyleBackColor = True
        '
        'txtSpan
        '
        Me.txtSpan.BackColor = System.Drawing.Color.White
        Me.txtSpan.Location = New System.Drawing.Point(137, 142)
        Me.txtSpan.Name = "txtSpan"
        Me.txtSpan.Size = New System.Drawing.Size(87, 20)
        Me.txtSpan.TabIndex = 16
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(55, 145)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(65, 13)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "Span Value:"
        '
        'btnSetZero
        '
        Me.btnSetZero.Location = New System.Drawing.Point(260, 97)
        Me.btnSetZero.Name = "btnSetZero"
        Me.btnSetZero.Size = New System.Drawing.Size(79, 23)
        Me.btnSetZero.TabIndex = 14
        Me.btnSetZero.Text = "Set Zero"
        Me.btnSetZero.UseVisualStyleBackColor = True
        '
        'txtZero
        '
        Me.txtZero.BackColor = System.Drawing.Color.White
        Me.txtZero.Location = New System.Drawing.Point(137, 100)
        Me.txtZero.Name = "txtZero"
        Me.txtZero.Size = New System.Drawing.Size(87, 20)
        Me.txtZero.TabIndex = 13
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(54, 103)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(51, 13)
        Me.Label10.TabIndex = 12
        Me.Label10.Text = "Zero Std:"
        '
        'txtRawVal
        '
        Me.txtRawVal.Location = New System.Drawing.Point(137, 224)
        Me.txtRawVal.Name = "txtRawVal"
        Me.txtRawVal.ReadOnly = True
        Me.txtRawVal.Size = New System.Drawing.Size(87, 20)
        Me.txtRawVal.TabIndex = 11
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(55, 227)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 13)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Raw Value:"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'frmCalib
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(487, 327)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.txtPV)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSetSpan)
        Me.Controls.Add(Me.txtSpan)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.btnSetZero)
        Me.Controls.Add(Me.txtZero)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtRawVal)
        Me.Controls.Add(Me.Label9)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCalib"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Calibrate"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents txtPV As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSetSpan As System.Windows.Forms.Button
    Friend WithEvents txtSpan As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btnSetZero As System.Windows.Forms.Button
    Friend WithEvents txtZero As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtRawVal As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
