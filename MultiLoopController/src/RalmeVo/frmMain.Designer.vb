Namespace RalmeVo
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle22 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle23 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle24 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle25 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle26 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle27 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle28 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle29 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle30 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle31 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle32 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle33 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle34 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle35 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle36 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle37 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle38 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle39 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle40 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle41 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle42 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle43 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle44 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle45 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle46 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle47 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle48 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle49 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle50 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle51 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle52 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle53 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle54 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle55 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle56 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle57 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle58 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle59 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle60 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle61 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle62 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle63 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle64 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.statMsg = New System.Windows.Forms.ToolStripStatusLabel
        Me.statProg = New System.Windows.Forms.ToolStripProgressBar
        Me.statTime = New System.Windows.Forms.ToolStripStatusLabel
        Me.mnuPopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuGauge = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCal = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCfg = New System.Windows.Forms.ToolStripMenuItem
        Me.tabUnits = New System.Windows.Forms.TabControl
        Me.TabPage0 = New System.Windows.Forms.TabPage
        Me.grdData1 = New System.Windows.Forms.DataGridView
        Me.U1LpName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U1PV = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U1UN = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U1SP = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U1OU = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U1MD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.grdData2 = New System.Windows.Forms.DataGridView
        Me.U2LpName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U2PV = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U2UN = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U2SP = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U2OU = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U2MD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.grdData3 = New System.Windows.Forms.DataGridView
        Me.U3LpName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U3PV = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U3UN = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U3SP = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U3OU = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U3MD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.grdData4 = New System.Windows.Forms.DataGridView
        Me.U4LpName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U4PV = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U4UN = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U4SP = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U4OU = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U4MD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.grdData5 = New System.Windows.Forms.DataGridView
        Me.U5LpName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U5PV = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U5UN = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U5SP = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U5OU = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U5MD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.grdData6 = New System.Windows.Forms.DataGridView
        Me.U6LpName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U6PV = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U6UN = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U6SP = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U6OU = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U6MD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.grdData7 = New System.Windows.Forms.DataGridView
        Me.U7LpName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U7PV = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U7UN = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U7SP = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U7OU = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U7MD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TabPage7 = New System.Windows.Forms.TabPage
        Me.grdData8 = New System.Windows.Forms.DataGridView
        Me.U8LpName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U8PV = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U8UN = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U8SP = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U8OU = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.U8MD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MinimizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.ConfigurationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAddModule = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRemoveModule = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEditModules = New System.Windows.Forms.ToolStripMenuItem
        Me.tabDispUnits = New System.Windows.Forms.TabControl
        Me.StatusStrip1.SuspendLayout()
        Me.mnuPopup.SuspendLayout()
        Me.tabUnits.SuspendLayout()
        Me.TabPage0.SuspendLayout()
        CType(Me.grdData1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        CType(Me.grdData2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        CType(Me.grdData3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        CType(Me.grdData4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        CType(Me.grdData5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        CType(Me.grdData6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage6.SuspendLayout()
        CType(Me.grdData7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage7.SuspendLayout()
        CType(Me.grdData8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 2000
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statMsg, Me.statProg, Me.statTime})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 466)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(750, 22)
        Me.StatusStrip1.TabIndex = 71
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'statMsg
        '
        Me.statMsg.AutoSize = False
        Me.statMsg.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.statMsg.Name = "statMsg"
        Me.statMsg.Size = New System.Drawing.Size(300, 17)
        '
        'statProg
        '
        Me.statProg.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.statProg.Name = "statProg"
        Me.statProg.Size = New System.Drawing.Size(250, 16)
        Me.statProg.Visible = False
        '
        'statTime
        '
        Me.statTime.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.statTime.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.statTime.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.statTime.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.statTime.Name = "statTime"
        Me.statTime.Padding = New System.Windows.Forms.Padding(0, 0, 80, 0)
        Me.statTime.Size = New System.Drawing.Size(183, 17)
        Me.statTime.Spring = True
        Me.statTime.Text = "Date and Time"
        Me.statTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mnuPopup
        '
        Me.mnuPopup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuGauge, Me.mnuCal, Me.mnuCfg})
        Me.mnuPopup.Name = "mnuPopup"
        Me.mnuPopup.Size = New System.Drawing.Size(179, 70)
        '
        'mnuGauge
        '
        Me.mnuGauge.Name = "mnuGauge"
        Me.mnuGauge.Size = New System.Drawing.Size(178, 22)
        Me.mnuGauge.Text = "Gauge Screen"
        '
        'mnuCal
        '
        Me.mnuCal.Name = "mnuCal"
        Me.mnuCal.Size = New System.Drawing.Size(178, 22)
        Me.mnuCal.Text = "Calibrate"
        '
        'mnuCfg
        '
        Me.mnuCfg.Name = "mnuCfg"
        Me.mnuCfg.Size = New System.Drawing.Size(178, 22)
        Me.mnuCfg.Text = "Loop Configuration"
        '
        'tabUnits
        '
        Me.tabUnits.Controls.Add(Me.TabPage0)
        Me.tabUnits.Controls.Add(Me.TabPage1)
        Me.tabUnits.Controls.Add(Me.TabPage2)
        Me.tabUnits.Controls.Add(Me.TabPage3)
        Me.tabUnits.Controls.Add(Me.TabPage4)
        Me.tabUnits.Controls.Add(Me.TabPage5)
        Me.tabUnits.Controls.Add(Me.TabPage6)
        Me.tabUnits.Controls.Add(Me.TabPage7)
        Me.tabUnits.Location = New System.Drawing.Point(-2, 25)
        Me.tabUnits.Name = "tabUnits"
        Me.tabUnits.SelectedIndex = 0
        Me.tabUnits.Size = New System.Drawing.Size(754, 335)
        Me.tabUnits.TabIndex = 72
        Me.tabUnits.Visible = False
        '
        'TabPage0
        '
        Me.TabPage0.Controls.Add(Me.grdData1)
        Me.TabPage0.Location = New System.Drawing.Point(4, 22)
        Me.TabPage0.Name = "TabPage0"
        Me.TabPage0.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage0.Size = New System.Drawing.Size(746, 309)
        Me.TabPage0.TabIndex = 1
        Me.TabPage0.Text = "Unit 1"
        Me.TabPage0.UseVisualStyleBackColor = True
        '
        'grdData1
        '
        Me.grdData1.AllowUserToAddRows = False
        Me.grdData1.AllowUserToDeleteRows = False
        Me.grdData1.AllowUserToResizeColumns = False
        Me.grdData1.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdData1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.grdData1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdData1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.U1LpName, Me.U1PV, Me.U1UN, Me.U1SP, Me.U1OU, Me.U1MD})
        Me.grdData1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdData1.Location = New System.Drawing.Point(3, 3)
        Me.grdData1.Name = "grdData1"
        Me.grdData1.RowHeadersVisible = False
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.grdData1.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.grdData1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdData1.Size = New System.Drawing.Size(740, 303)
        Me.grdData1.TabIndex = 71
        '
        'U1LpName
        '
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.White
        Me.U1LpName.DefaultCellStyle = DataGridViewCellStyle3
        Me.U1LpName.DividerWidth = 1
        Me.U1LpName.HeaderText = "Loop Name"
        Me.U1LpName.Name = "U1LpName"
        Me.U1LpName.ReadOnly = True
        Me.U1LpName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U1LpName.Width = 128
        '
        'U1PV
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.Black
        Me.U1PV.DefaultCellStyle = DataGridViewCellStyle4
        Me.U1PV.DividerWidth = 1
        Me.U1PV.HeaderText = "Present Value"
        Me.U1PV.Name = "U1PV"
        Me.U1PV.ReadOnly = True
        Me.U1PV.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U1PV.Width = 128
        '
        'U1UN
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.Color.Black
        Me.U1UN.DefaultCellStyle = DataGridViewCellStyle5
        Me.U1UN.DividerWidth = 1
        Me.U1UN.HeaderText = "Units"
        Me.U1UN.Name = "U1UN"
        Me.U1UN.ReadOnly = True
        Me.U1UN.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U1UN.Width = 96
        '
        'U1SP
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.Color.Black
        Me.U1SP.DefaultCellStyle = DataGridViewCellStyle6
        Me.U1SP.DividerWidth = 1
        Me.U1SP.HeaderText = "Setpoint"
        Me.U1SP.Name = "U1SP"
        Me.U1SP.ReadOnly = True
        Me.U1SP.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U1SP.Width = 128
        '
        'U1OU
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.Color.Black
        Me.U1OU.DefaultCellStyle = DataGridViewCellStyle7
        Me.U1OU.DividerWidth = 1
        Me.U1OU.HeaderText = "Output %"
        Me.U1OU.Name = "U1OU"
        Me.U1OU.ReadOnly = True
        Me.U1OU.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U1OU.Width = 128
        '
        'U1MD
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.Color.Black
        Me.U1MD.DefaultCellStyle = DataGridViewCellStyle8
        Me.U1MD.DividerWidth = 1
        Me.U1MD.HeaderText = "Control Mode"
        Me.U1MD.Name = "U1MD"
        Me.U1MD.ReadOnly = True
        Me.U1MD.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U1MD.Width = 128
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.grdData2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(746, 309)
        Me.TabPage1.TabIndex = 2
        Me.TabPage1.Text = "Unit 2"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'grdData2
        '
        Me.grdData2.AllowUserToAddRows = False
        Me.grdData2.AllowUserToDeleteRows = False
        Me.grdData2.AllowUserToResizeColumns = False
        Me.grdData2.AllowUserToResizeRows = False
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdData2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.grdData2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdData2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.U2LpName, Me.U2PV, Me.U2UN, Me.U2SP, Me.U2OU, Me.U2MD})
        Me.grdData2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdData2.Location = New System.Drawing.Point(0, 0)
        Me.grdData2.Name = "grdData2"
        Me.grdData2.RowHeadersVisible = False
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.grdData2.RowsDefaultCellStyle = DataGridViewCellStyle10
        Me.grdData2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdData2.Size = New System.Drawing.Size(746, 309)
        Me.grdData2.TabIndex = 72
        '
        'U2LpName
        '
        DataGridViewCellStyle11.BackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.Color.White
        Me.U2LpName.DefaultCellStyle = DataGridViewCellStyle11
        Me.U2LpName.DividerWidth = 1
        Me.U2LpName.HeaderText = "Loop Name"
        Me.U2LpName.Name = "U2LpName"
        Me.U2LpName.ReadOnly = True
        Me.U2LpName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U2LpName.Width = 128
        '
        'U2PV
        '
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.Color.Black
        Me.U2PV.DefaultCellStyle = DataGridViewCellStyle12
        Me.U2PV.DividerWidth = 1
        Me.U2PV.HeaderText = "Present Value"
        Me.U2PV.Name = "U2PV"
        Me.U2PV.ReadOnly = True
        Me.U2PV.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U2PV.Width = 128
        '
        'U2UN
        '
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.Color.Black
        Me.U2UN.DefaultCellStyle = DataGridViewCellStyle13
        Me.U2UN.DividerWidth = 1
        Me.U2UN.HeaderText = "Units"
        Me.U2UN.Name = "U2UN"
        Me.U2UN.ReadOnly = True
        Me.U2UN.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U2UN.Width = 96
        '
        'U2SP
        '
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.Color.Black
        Me.U2SP.DefaultCellStyle = DataGridViewCellStyle14
        Me.U2SP.DividerWidth = 1
        Me.U2SP.HeaderText = "Setpoint"
        Me.U2SP.Name = "U2SP"
        Me.U2SP.ReadOnly = True
        Me.U2SP.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U2SP.Width = 128
        '
        'U2OU
        '
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.Color.Black
        Me.U2OU.DefaultCellStyle = DataGridViewCellStyle15
        Me.U2OU.DividerWidth = 1
        Me.U2OU.HeaderText = "Output %"
        Me.U2OU.Name = "U2OU"
        Me.U2OU.ReadOnly = True
        Me.U2OU.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U2OU.Width = 128
        '
        'U2MD
        '
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle16.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.Color.Black
        Me.U2MD.DefaultCellStyle = DataGridViewCellStyle16
        Me.U2MD.DividerWidth = 1
        Me.U2MD.HeaderText = "Control Mode"
        Me.U2MD.Name = "U2MD"
        Me.U2MD.ReadOnly = True
        Me.U2MD.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U2MD.Width = 128
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.grdData3)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(746, 309)
        Me.TabPage2.TabIndex = 3
        Me.TabPage2.Text = "Unit 3"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'grdData3
        '
        Me.grdData3.AllowUserToAddRows = False
        Me.grdData3.AllowUserToDeleteRows = False
        Me.grdData3.AllowUserToResizeColumns = False
        Me.grdData3.AllowUserToResizeRows = False
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle17.BackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle17.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle17.SelectionBackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle17.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdData3.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle17
        Me.grdData3.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdData3.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.U3LpName, Me.U3PV, Me.U3UN, Me.U3SP, Me.U3OU, Me.U3MD})
        Me.grdData3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdData3.Location = New System.Drawing.Point(0, 0)
        Me.grdData3.Name = "grdData3"
        Me.grdData3.RowHeadersVisible = False
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.grdData3.RowsDefaultCellStyle = DataGridViewCellStyle18
        Me.grdData3.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdData3.Size = New System.Drawing.Size(746, 309)
        Me.grdData3.TabIndex = 72
        '
        'U3LpName
        '
        DataGridViewCellStyle19.BackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle19.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle19.SelectionBackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle19.SelectionForeColor = System.Drawing.Color.White
        Me.U3LpName.DefaultCellStyle = DataGridViewCellStyle19
        Me.U3LpName.DividerWidth = 1
        Me.U3LpName.HeaderText = "Loop Name"
        Me.U3LpName.Name = "U3LpName"
        Me.U3LpName.ReadOnly = True
        Me.U3LpName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U3LpName.Width = 128
        '
        'U3PV
        '
        DataGridViewCellStyle20.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle20.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle20.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle20.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle20.SelectionForeColor = System.Drawing.Color.Black
        Me.U3PV.DefaultCellStyle = DataGridViewCellStyle20
        Me.U3PV.DividerWidth = 1
        Me.U3PV.HeaderText = "Present Value"
        Me.U3PV.Name = "U3PV"
        Me.U3PV.ReadOnly = True
        Me.U3PV.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U3PV.Width = 128
        '
        'U3UN
        '
        DataGridViewCellStyle21.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle21.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle21.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle21.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle21.SelectionForeColor = System.Drawing.Color.Black
        Me.U3UN.DefaultCellStyle = DataGridViewCellStyle21
        Me.U3UN.DividerWidth = 1
        Me.U3UN.HeaderText = "Units"
        Me.U3UN.Name = "U3UN"
        Me.U3UN.ReadOnly = True
        Me.U3UN.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U3UN.Width = 96
        '
        'U3SP
        '
        DataGridViewCellStyle22.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle22.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle22.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle22.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle22.SelectionForeColor = System.Drawing.Color.Black
        Me.U3SP.DefaultCellStyle = DataGridViewCellStyle22
        Me.U3SP.DividerWidth = 1
        Me.U3SP.HeaderText = "Setpoint"
        Me.U3SP.Name = "U3SP"
        Me.U3SP.ReadOnly = True
        Me.U3SP.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U3SP.Width = 128
        '
        'U3OU
        '
        DataGridViewCellStyle23.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle23.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle23.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle23.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle23.SelectionForeColor = System.Drawing.Color.Black
        Me.U3OU.DefaultCellStyle = DataGridViewCellStyle23
        Me.U3OU.DividerWidth = 1
        Me.U3OU.HeaderText = "Output %"
        Me.U3OU.Name = "U3OU"
        Me.U3OU.ReadOnly = True
        Me.U3OU.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U3OU.Width = 128
        '
        'U3MD
        '
        DataGridViewCellStyle24.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle24.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle24.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle24.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle24.SelectionForeColor = System.Drawing.Color.Black
        Me.U3MD.DefaultCellStyle = DataGridViewCellStyle24
        Me.U3MD.DividerWidth = 1
        Me.U3MD.HeaderText = "Control Mode"
        Me.U3MD.Name = "U3MD"
        Me.U3MD.ReadOnly = True
        Me.U3MD.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U3MD.Width = 128
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.grdData4)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(746, 309)
        Me.TabPage3.TabIndex = 4
        Me.TabPage3.Text = "Unit 4"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'grdData4
        '
        Me.grdData4.AllowUserToAddRows = False
        Me.grdData4.AllowUserToDeleteRows = False
        Me.grdData4.AllowUserToResizeColumns = False
        Me.grdData4.AllowUserToResizeRows = False
        DataGridViewCellStyle25.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle25.BackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle25.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle25.SelectionBackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle25.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle25.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdData4.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle25
        Me.grdData4.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdData4.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.U4LpName, Me.U4PV, Me.U4UN, Me.U4SP, Me.U4OU, Me.U4MD})
        Me.grdData4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdData4.Location = New System.Drawing.Point(0, 0)
        Me.grdData4.Name = "grdData4"
        Me.grdData4.RowHeadersVisible = False
        DataGridViewCellStyle26.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.grdData4.RowsDefaultCellStyle = DataGridViewCellStyle26
        Me.grdData4.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdData4.Size = New System.Drawing.Size(746, 309)
        Me.grdData4.TabIndex = 72
        '
        'U4LpName
        '
        DataGridViewCellStyle27.BackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle27.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle27.SelectionBackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle27.SelectionForeColor = System.Drawing.Color.White
        Me.U4LpName.DefaultCellStyle = DataGridViewCellStyle27
        Me.U4LpName.DividerWidth = 1
        Me.U4LpName.HeaderText = "Loop Name"
        Me.U4LpName.Name = "U4LpName"
        Me.U4LpName.ReadOnly = True
        Me.U4LpName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U4LpName.Width = 128
        '
        'U4PV
        '
        DataGridViewCellStyle28.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle28.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle28.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle28.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle28.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle28.SelectionForeColor = System.Drawing.Color.Black
        Me.U4PV.DefaultCellStyle = DataGridViewCellStyle28
        Me.U4PV.DividerWidth = 1
        Me.U4PV.HeaderText = "Present Value"
        Me.U4PV.Name = "U4PV"
        Me.U4PV.ReadOnly = True
        Me.U4PV.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U4PV.Width = 128
        '
        'U4UN
        '
        DataGridViewCellStyle29.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle29.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle29.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle29.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle29.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle29.SelectionForeColor = System.Drawing.Color.Black
        Me.U4UN.DefaultCellStyle = DataGridViewCellStyle29
        Me.U4UN.DividerWidth = 1
        Me.U4UN.HeaderText = "Units"
        Me.U4UN.Name = "U4UN"
        Me.U4UN.ReadOnly = True
        Me.U4UN.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U4UN.Width = 96
        '
        'U4SP
        '
        DataGridViewCellStyle30.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle30.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle30.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle30.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle30.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle30.SelectionForeColor = System.Drawing.Color.Black
        Me.U4SP.DefaultCellStyle = DataGridViewCellStyle30
        Me.U4SP.DividerWidth = 1
        Me.U4SP.HeaderText = "Setpoint"
        Me.U4SP.Name = "U4SP"
        Me.U4SP.ReadOnly = True
        Me.U4SP.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U4SP.Width = 128
        '
        'U4OU
        '
        DataGridViewCellStyle31.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle31.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle31.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle31.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle31.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle31.SelectionForeColor = System.Drawing.Color.Black
        Me.U4OU.DefaultCellStyle = DataGridViewCellStyle31
        Me.U4OU.DividerWidth = 1
        Me.U4OU.HeaderText = "Output %"
        Me.U4OU.Name = "U4OU"
        Me.U4OU.ReadOnly = True
        Me.U4OU.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U4OU.Width = 128
        '
        'U4MD
        '
        DataGridViewCellStyle32.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle32.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle32.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle32.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle32.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle32.SelectionForeColor = System.Drawing.Color.Black
        Me.U4MD.DefaultCellStyle = DataGridViewCellStyle32
        Me.U4MD.DividerWidth = 1
        Me.U4MD.HeaderText = "Control Mode"
        Me.U4MD.Name = "U4MD"
        Me.U4MD.ReadOnly = True
        Me.U4MD.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U4MD.Width = 128
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.grdData5)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(746, 309)
        Me.TabPage4.TabIndex = 5
        Me.TabPage4.Text = "Unit 5"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'grdData5
        '
        Me.grdData5.AllowUserToAddRows = False
        Me.grdData5.AllowUserToDeleteRows = False
        Me.grdData5.AllowUserToResizeColumns = False
        Me.grdData5.AllowUserToResizeRows = False
        DataGridViewCellStyle33.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle33.BackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle33.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle33.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle33.SelectionBackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle33.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle33.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdData5.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle33
        Me.grdData5.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdData5.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.U5LpName, Me.U5PV, Me.U5UN, Me.U5SP, Me.U5OU, Me.U5MD})
        Me.grdData5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdData5.Location = New System.Drawing.Point(0, 0)
        Me.grdData5.Name = "grdData5"
        Me.grdData5.RowHeadersVisible = False
        DataGridViewCellStyle34.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.grdData5.RowsDefaultCellStyle = DataGridViewCellStyle34
        Me.grdData5.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdData5.Size = New System.Drawing.Size(746, 309)
        Me.grdData5.TabIndex = 73
        '
        'U5LpName
        '
        DataGridViewCellStyle35.BackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle35.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle35.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle35.SelectionBackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle35.SelectionForeColor = System.Drawing.Color.White
        Me.U5LpName.DefaultCellStyle = DataGridViewCellStyle35
        Me.U5LpName.DividerWidth = 1
        Me.U5LpName.HeaderText = "Loop Name"
        Me.U5LpName.Name = "U5LpName"
        Me.U5LpName.ReadOnly = True
        Me.U5LpName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U5LpName.Width = 128
        '
        'U5PV
        '
        DataGridViewCellStyle36.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle36.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle36.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle36.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle36.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle36.SelectionForeColor = System.Drawing.Color.Black
        Me.U5PV.DefaultCellStyle = DataGridViewCellStyle36
        Me.U5PV.DividerWidth = 1
        Me.U5PV.HeaderText = "Present Value"
        Me.U5PV.Name = "U5PV"
        Me.U5PV.ReadOnly = True
        Me.U5PV.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U5PV.Width = 128
        '
        'U5UN
        '
        DataGridViewCellStyle37.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle37.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle37.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle37.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle37.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle37.SelectionForeColor = System.Drawing.Color.Black
        Me.U5UN.DefaultCellStyle = DataGridViewCellStyle37
        Me.U5UN.DividerWidth = 1
        Me.U5UN.HeaderText = "Units"
        Me.U5UN.Name = "U5UN"
        Me.U5UN.ReadOnly = True
        Me.U5UN.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U5UN.Width = 96
        '
        'U5SP
        '
        DataGridViewCellStyle38.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle38.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle38.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle38.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle38.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle38.SelectionForeColor = System.Drawing.Color.Black
        Me.U5SP.DefaultCellStyle = DataGridViewCellStyle38
        Me.U5SP.DividerWidth = 1
        Me.U5SP.HeaderText = "Setpoint"
        Me.U5SP.Name = "U5SP"
        Me.U5SP.ReadOnly = True
        Me.U5SP.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U5SP.Width = 128
        '
        'U5OU
        '
        DataGridViewCellStyle39.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle39.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle39.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle39.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle39.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle39.SelectionForeColor = System.Drawing.Color.Black
        Me.U5OU.DefaultCellStyle = DataGridViewCellStyle39
        Me.U5OU.DividerWidth = 1
        Me.U5OU.HeaderText = "Output %"
        Me.U5OU.Name = "U5OU"
        Me.U5OU.ReadOnly = True
        Me.U5OU.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U5OU.Width = 128
        '
        'U5MD
        '
        DataGridViewCellStyle40.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle40.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle40.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle40.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle40.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle40.SelectionForeColor = System.Drawing.Color.Black
        Me.U5MD.DefaultCellStyle = DataGridViewCellStyle40
        Me.U5MD.DividerWidth = 1
        Me.U5MD.HeaderText = "Control Mode"
        Me.U5MD.Name = "U5MD"
        Me.U5MD.ReadOnly = True
        Me.U5MD.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U5MD.Width = 128
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.grdData6)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(746, 309)
        Me.TabPage5.TabIndex = 6
        Me.TabPage5.Text = "Unit 6"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'grdData6
        '
        Me.grdData6.AllowUserToAddRows = False
        Me.grdData6.AllowUserToDeleteRows = False
        Me.grdData6.AllowUserToResizeColumns = False
        Me.grdData6.AllowUserToResizeRows = False
        DataGridViewCellStyle41.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle41.BackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle41.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle41.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle41.SelectionBackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle41.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle41.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdData6.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle41
        Me.grdData6.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdData6.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.U6LpName, Me.U6PV, Me.U6UN, Me.U6SP, Me.U6OU, Me.U6MD})
        Me.grdData6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdData6.Location = New System.Drawing.Point(0, 0)
        Me.grdData6.Name = "grdData6"
        Me.grdData6.RowHeadersVisible = False
        DataGridViewCellStyle42.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.grdData6.RowsDefaultCellStyle = DataGridViewCellStyle42
        Me.grdData6.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdData6.Size = New System.Drawing.Size(746, 309)
        Me.grdData6.TabIndex = 73
        '
        'U6LpName
        '
        DataGridViewCellStyle43.BackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle43.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle43.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle43.SelectionBackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle43.SelectionForeColor = System.Drawing.Color.White
        Me.U6LpName.DefaultCellStyle = DataGridViewCellStyle43
        Me.U6LpName.DividerWidth = 1
        Me.U6LpName.HeaderText = "Loop Name"
        Me.U6LpName.Name = "U6LpName"
        Me.U6LpName.ReadOnly = True
        Me.U6LpName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U6LpName.Width = 128
        '
        'U6PV
        '
        DataGridViewCellStyle44.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle44.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle44.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle44.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle44.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle44.SelectionForeColor = System.Drawing.Color.Black
        Me.U6PV.DefaultCellStyle = DataGridViewCellStyle44
        Me.U6PV.DividerWidth = 1
        Me.U6PV.HeaderText = "Present Value"
        Me.U6PV.Name = "U6PV"
        Me.U6PV.ReadOnly = True
        Me.U6PV.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U6PV.Width = 128
        '
        'U6UN
        '
        DataGridViewCellStyle45.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle45.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle45.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle45.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle45.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle45.SelectionForeColor = System.Drawing.Color.Black
        Me.U6UN.DefaultCellStyle = DataGridViewCellStyle45
        Me.U6UN.DividerWidth = 1
        Me.U6UN.HeaderText = "Units"
        Me.U6UN.Name = "U6UN"
        Me.U6UN.ReadOnly = True
        Me.U6UN.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U6UN.Width = 96
        '
        'U6SP
        '
        DataGridViewCellStyle46.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle46.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle46.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle46.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle46.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle46.SelectionForeColor = System.Drawing.Color.Black
        Me.U6SP.DefaultCellStyle = DataGridViewCellStyle46
        Me.U6SP.DividerWidth = 1
        Me.U6SP.HeaderText = "Setpoint"
        Me.U6SP.Name = "U6SP"
        Me.U6SP.ReadOnly = True
        Me.U6SP.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U6SP.Width = 128
        '
        'U6OU
        '
        DataGridViewCellStyle47.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle47.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle47.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle47.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle47.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle47.SelectionForeColor = System.Drawing.Color.Black
        Me.U6OU.DefaultCellStyle = DataGridViewCellStyle47
        Me.U6OU.DividerWidth = 1
        Me.U6OU.HeaderText = "Output %"
        Me.U6OU.Name = "U6OU"
        Me.U6OU.ReadOnly = True
        Me.U6OU.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U6OU.Width = 128
        '
        'U6MD
        '
        DataGridViewCellStyle48.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle48.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle48.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle48.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle48.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle48.SelectionForeColor = System.Drawing.Color.Black
        Me.U6MD.DefaultCellStyle = DataGridViewCellStyle48
        Me.U6MD.DividerWidth = 1
        Me.U6MD.HeaderText = "Control Mode"
        Me.U6MD.Name = "U6MD"
        Me.U6MD.ReadOnly = True
        Me.U6MD.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U6MD.Width = 128
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.grdData7)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(746, 309)
        Me.TabPage6.TabIndex = 7
        Me.TabPage6.Text = "Unit 7"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'grdData7
        '
        Me.grdData7.AllowUserToAddRows = False
        Me.grdData7.AllowUserToDeleteRows = False
        Me.grdData7.AllowUserToResizeColumns = False
        Me.grdData7.AllowUserToResizeRows = False
        DataGridViewCellStyle49.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle49.BackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle49.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle49.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle49.SelectionBackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle49.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle49.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdData7.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle49
        Me.grdData7.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdData7.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.U7LpName, Me.U7PV, Me.U7UN, Me.U7SP, Me.U7OU, Me.U7MD})
        Me.grdData7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdData7.Location = New System.Drawing.Point(0, 0)
        Me.grdData7.Name = "grdData7"
        Me.grdData7.RowHeadersVisible = False
        DataGridViewCellStyle50.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.grdData7.RowsDefaultCellStyle = DataGridViewCellStyle50
        Me.grdData7.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdData7.Size = New System.Drawing.Size(746, 309)
        Me.grdData7.TabIndex = 73
        '
        'U7LpName
        '
        DataGridViewCellStyle51.BackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle51.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle51.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle51.SelectionBackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle51.SelectionForeColor = System.Drawing.Color.White
        Me.U7LpName.DefaultCellStyle = DataGridViewCellStyle51
        Me.U7LpName.DividerWidth = 1
        Me.U7LpName.HeaderText = "Loop Name"
        Me.U7LpName.Name = "U7LpName"
        Me.U7LpName.ReadOnly = True
        Me.U7LpName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U7LpName.Width = 128
        '
        'U7PV
        '
        DataGridViewCellStyle52.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle52.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle52.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle52.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle52.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle52.SelectionForeColor = System.Drawing.Color.Black
        Me.U7PV.DefaultCellStyle = DataGridViewCellStyle52
        Me.U7PV.DividerWidth = 1
        Me.U7PV.HeaderText = "Present Value"
        Me.U7PV.Name = "U7PV"
        Me.U7PV.ReadOnly = True
        Me.U7PV.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U7PV.Width = 128
        '
        'U7UN
        '
        DataGridViewCellStyle53.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle53.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle53.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle53.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle53.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle53.SelectionForeColor = System.Drawing.Color.Black
        Me.U7UN.DefaultCellStyle = DataGridViewCellStyle53
        Me.U7UN.DividerWidth = 1
        Me.U7UN.HeaderText = "Units"
        Me.U7UN.Name = "U7UN"
        Me.U7UN.ReadOnly = True
        Me.U7UN.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U7UN.Width = 96
        '
        'U7SP
        '
        DataGridViewCellStyle54.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle54.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle54.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle54.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle54.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle54.SelectionForeColor = System.Drawing.Color.Black
        Me.U7SP.DefaultCellStyle = DataGridViewCellStyle54
        Me.U7SP.DividerWidth = 1
        Me.U7SP.HeaderText = "Setpoint"
        Me.U7SP.Name = "U7SP"
        Me.U7SP.ReadOnly = True
        Me.U7SP.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U7SP.Width = 128
        '
        'U7OU
        '
        DataGridViewCellStyle55.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle55.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle55.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle55.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle55.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle55.SelectionForeColor = System.Drawing.Color.Black
        Me.U7OU.DefaultCellStyle = DataGridViewCellStyle55
        Me.U7OU.DividerWidth = 1
        Me.U7OU.HeaderText = "Output %"
        Me.U7OU.Name = "U7OU"
        Me.U7OU.ReadOnly = True
        Me.U7OU.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U7OU.Width = 128
        '
        'U7MD
        '
        DataGridViewCellStyle56.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle56.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle56.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle56.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle56.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle56.SelectionForeColor = System.Drawing.Color.Black
        Me.U7MD.DefaultCellStyle = DataGridViewCellStyle56
        Me.U7MD.DividerWidth = 1
        Me.U7MD.HeaderText = "Control Mode"
        Me.U7MD.Name = "U7MD"
        Me.U7MD.ReadOnly = True
        Me.U7MD.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U7MD.Width = 128
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.grdData8)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Size = New System.Drawing.Size(746, 309)
        Me.TabPage7.TabIndex = 8
        Me.TabPage7.Text = "Unit 8"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'grdData8
        '
        Me.grdData8.AllowUserToAddRows = False
        Me.grdData8.AllowUserToDeleteRows = False
        Me.grdData8.AllowUserToResizeColumns = False
        Me.grdData8.AllowUserToResizeRows = False
        DataGridViewCellStyle57.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle57.BackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle57.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle57.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle57.SelectionBackColor = System.Drawing.Color.DarkCyan
        DataGridViewCellStyle57.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle57.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdData8.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle57
        Me.grdData8.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdData8.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.U8LpName, Me.U8PV, Me.U8UN, Me.U8SP, Me.U8OU, Me.U8MD})
        Me.grdData8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdData8.Location = New System.Drawing.Point(0, 0)
        Me.grdData8.Name = "grdData8"
        Me.grdData8.RowHeadersVisible = False
        DataGridViewCellStyle58.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.grdData8.RowsDefaultCellStyle = DataGridViewCellStyle58
        Me.grdData8.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdData8.Size = New System.Drawing.Size(746, 309)
        Me.grdData8.TabIndex = 73
        '
        'U8LpName
        '
        DataGridViewCellStyle59.BackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle59.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle59.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle59.SelectionBackColor = System.Drawing.Color.MediumBlue
        DataGridViewCellStyle59.SelectionForeColor = System.Drawing.Color.White
        Me.U8LpName.DefaultCellStyle = DataGridViewCellStyle59
        Me.U8LpName.DividerWidth = 1
        Me.U8LpName.HeaderText = "Loop Name"
        Me.U8LpName.Name = "U8LpName"
        Me.U8LpName.ReadOnly = True
        Me.U8LpName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U8LpName.Width = 128
        '
        'U8PV
        '
        DataGridViewCellStyle60.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle60.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle60.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle60.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle60.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle60.SelectionForeColor = System.Drawing.Color.Black
        Me.U8PV.DefaultCellStyle = DataGridViewCellStyle60
        Me.U8PV.DividerWidth = 1
        Me.U8PV.HeaderText = "Present Value"
        Me.U8PV.Name = "U8PV"
        Me.U8PV.ReadOnly = True
        Me.U8PV.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U8PV.Width = 128
        '
        'U8UN
        '
        DataGridViewCellStyle61.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle61.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle61.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle61.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle61.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle61.SelectionForeColor = System.Drawing.Color.Black
        Me.U8UN.DefaultCellStyle = DataGridViewCellStyle61
        Me.U8UN.DividerWidth = 1
        Me.U8UN.HeaderText = "Units"
        Me.U8UN.Name = "U8UN"
        Me.U8UN.ReadOnly = True
        Me.U8UN.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U8UN.Width = 96
        '
        'U8SP
        '
        DataGridViewCellStyle62.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle62.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle62.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle62.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle62.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle62.SelectionForeColor = System.Drawing.Color.Black
        Me.U8SP.DefaultCellStyle = DataGridViewCellStyle62
        Me.U8SP.DividerWidth = 1
        Me.U8SP.HeaderText = "Setpoint"
        Me.U8SP.Name = "U8SP"
        Me.U8SP.ReadOnly = True
        Me.U8SP.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U8SP.Width = 128
        '
        'U8OU
        '
        DataGridViewCellStyle63.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle63.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle63.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle63.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle63.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle63.SelectionForeColor = System.Drawing.Color.Black
        Me.U8OU.DefaultCellStyle = DataGridViewCellStyle63
        Me.U8OU.DividerWidth = 1
        Me.U8OU.HeaderText = "Output %"
        Me.U8OU.Name = "U8OU"
        Me.U8OU.ReadOnly = True
        Me.U8OU.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U8OU.Width = 128
        '
        'U8MD
        '
        DataGridViewCellStyle64.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle64.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle64.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle64.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle64.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle64.SelectionForeColor = System.Drawing.Color.Black
        Me.U8MD.DefaultCellStyle = DataGridViewCellStyle64
        Me.U8MD.DividerWidth = 1
        Me.U8MD.HeaderText = "Control Mode"
        Me.U8MD.Name = "U8MD"
        Me.U8MD.ReadOnly = True
        Me.U8MD.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.U8MD.Width = 128
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ConfigurationToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(750, 24)
        Me.MenuStrip1.TabIndex = 73
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem, Me.MinimizeToolStripMenuItem, Me.mnuAbout})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'MinimizeToolStripMenuItem
        '
        Me.MinimizeToolStripMenuItem.Name = "MinimizeToolStripMenuItem"
        Me.MinimizeToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.MinimizeToolStripMenuItem.Text = "Minimize"
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(123, 22)
        Me.mnuAbout.Text = "About"
        '
        'ConfigurationToolStripMenuItem
        '
        Me.ConfigurationToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddModule, Me.mnuRemoveModule, Me.mnuEditModules})
        Me.ConfigurationToolStripMenuItem.Name = "ConfigurationToolStripMenuItem"
        Me.ConfigurationToolStripMenuItem.Size = New System.Drawing.Size(93, 20)
        Me.ConfigurationToolStripMenuItem.Text = "Configuration"
        '
        'mnuAddModule
        '
        Me.mnuAddModule.Name = "mnuAddModule"
        Me.mnuAddModule.Size = New System.Drawing.Size(181, 22)
        Me.mnuAddModule.Text = "Add I/O Module"
        '
        'mnuRemoveModule
        '
        Me.mnuRemoveModule.Name = "mnuRemoveModule"
        Me.mnuRemoveModule.Size = New System.Drawing.Size(181, 22)
        Me.mnuRemoveModule.Text = "Remove I/O Module"
        '
        'mnuEditModules
        '
        Me.mnuEditModules.Name = "mnuEditModules"
        Me.mnuEditModules.Size = New System.Drawing.Size(181, 22)
        Me.mnuEditModules.Text = "Edit I/O Module"
        '
        'tabDispUnits
        '
        Me.tabDispUnits.Location = New System.Drawing.Point(-2, 25)
        Me.tabDispUnits.Name = "tabDispUnits"
        Me.tabDispUnits.SelectedIndex = 0
        Me.tabDispUnits.Size = New System.Drawing.Size(754, 335)
        Me.tabDispUnits.TabIndex = 74
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(750, 488)
        Me.Controls.Add(Me.tabDispUnits)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.tabUnits)
        Me.Controls.Add(Me.StatusStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(200, 100)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "QUAVOVEX Analog Input/Output Module"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.mnuPopup.ResumeLayout(False)
        Me.tabUnits.ResumeLayout(False)
        Me.TabPage0.ResumeLayout(False)
        CType(Me.grdData1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        CType(Me.grdData2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        CType(Me.grdData3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        CType(Me.grdData4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        CType(Me.grdData5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        CType(Me.grdData6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage6.ResumeLayout(False)
        CType(Me.grdData7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage7.ResumeLayout(False)
        CType(Me.grdData8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


End Class
End Namespace
