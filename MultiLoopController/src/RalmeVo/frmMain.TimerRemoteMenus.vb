' Runs the main form's periodic work, the OPC item publishing and the grid and menu pop-ups for up
' to eight units, each holding TRACES_PER_UNIT loop slots in goLoops(unit, loop). Timer1_Tick
' counts down maintenance mode and the startup delay, then calls MainUpdate1 each tick and
' periodically restarts serial communication for units whose bus port no longer matches the
' configured port. CreateOPCProvider must run before AddLoopOPCItems or RemoveLoopOPCItems do
' anything, since both exit while OPCSvr is Nothing. Every handler that opens a modal dialog
' disables Timer1 first and re-enables it afterwards, including on an exception.
Namespace RalmeVo
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Loop List Support Routines"
    ''' <summary>
    ''' Scans slots from 0 upward and returns the first one that is both inactive and named "None";
    ''' a slot named "None" that is still Active is skipped. Returns -1 when every slot is taken or
    ''' when an exception has been shown in a message box.
    ''' </summary>
    Private Function GetLowestUnusedLoop(ByVal iUnit As Integer) As Integer
        Try

            'Return the lowest loop index with LpName = "None" and Active=False

            Dim i As Integer
            For i = 0 To TRACES_PER_UNIT - 1
                If goLoops(iUnit, i).Active = False And goLoops(iUnit, i).LpName = "None" Then
                    Return i
                End If
            Next

            Return -1 'No empty loops (Full)

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Returns the first slot whose LpName equals the name, so duplicate names resolve to the
    ''' lowest index. Returns -1 when nothing matches; only grdData1_CellClick range-checks the
    ''' result, while the menu handlers hand it straight to their dialogs.
    ''' </summary>
    Private Function GetLpIndexFromName(ByVal name As String, ByVal iUnit As Integer) As Integer
        Try

            Dim i As Integer
            For i = 0 To TRACES_PER_UNIT - 1
                If goLoops(iUnit, i).LpName = name Then
                    Return i
                End If
            Next

            Return -1 'No matching loop found!!

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return -1
        End Try
    End Function
#End Region

#Region "Main Update Timer"
    Private ConnectDelay As Integer

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            ' Re-entrancy guard: if a previous tick is still running, for example while a message
            ' box pumps messages, this tick is skipped. Exiting here also skips the reset at the
            ' end, which is correct because the running tick owns the flag.
            If (TimerFlag) Then
                Exit Sub
            Else
                TimerFlag = True
            End If

            ' Counts maintenance mode down one tick at a time; SetNormalMode runs only on the tick
            ' that takes the count from 1 to 0, and a count already at 0 does nothing.
            If (MaintModeTimer > 0) Then
                MaintModeTimer = MaintModeTimer - 1
                If (MaintModeTimer = 0) Then SetNormalMode()
            End If


            'Read some system configuration at startup...
            GetTime()

            ' While UpdateDelay is positive, only the status message is shown and MainUpdate1 is
            ' held back. For example, a value of 3 gives three ticks of "Reading…" before the
            ' first update on the fourth tick.
            If UpdateDelay > 0 Then
                UpdateDelay = UpdateDelay - 1
                statMsg.Text = "Reading Controller Configuration ..."
            Else
                MainUpdate1()
            End If


            'Check for Loop communication failure..
            '(Forced resync)

            If CommChkTime > 0 Then
                CommChkTime = CommChkTime - 1
            Else
                ' Reloading 10 means the comm check runs once every 11 ticks: ten ticks count 10
                ' down to 0, then the next tick does the check.
                CommChkTime = 10
                ' The config-mode guard skips the whole port scan, so no unit is restarted while
                ' CfgBusyFlag is set.
                If CfgBusyFlag = False Then  'Never switch Comm channels if Config. Mode is active...
                    Dim iUnit As Integer
                    Dim iPort As Integer
                    For iUnit = 0 To 7
                        ' Strips the first three characters of the configured name, so "COM12"
                        ' yields "12"; a remainder that is not numeric skips that unit.
                        If IsNumeric(Microsoft.VisualBasic.Right(CommPort(iUnit), Len(CommPort(iUnit)) - 3)) Then
                            iPort = CInt(Microsoft.VisualBasic.Right(CommPort(iUnit), Len(CommPort(iUnit)) - 3))
                            If Not objControlBus(iUnit) Is Nothing Then
                                ' StartComm is called only when the bus object exists, its current
                                ' port differs from the configured one, and the configured port
                                ' appears among the system's serial port names.
                                If objControlBus(iUnit).CommPort <> iPort Then
                                    If My.Computer.Ports.SerialPortNames.Contains("COM" & iPort) Then
                                        objControlBus(iUnit).StartComm()
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-Timer1")

            ' After the message box, the exception is logged to file when a logger exists, and End
            ' then terminates the whole application, so TimerFlag is never reset.
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.ERR, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

            End

        Finally

        End Try
        'Enable Next time thru
        TimerFlag = False
    End Sub
#End Region

#Region "OPC Server Setup"


    ''' <summary>
    ''' Builds and returns the XML text only; nothing is written here. A fresh GUID is generated on
    ''' every call, so two calls for the same port give different ClsidServer values. Port is
    ''' appended verbatim to form the ProgID and server names.
    ''' </summary>
    Private Function CreateServerCfgFile(ByVal Port As String) As String
        Dim strID As String
        Dim sFile As String

        'Create a new GUID for the server config...
        sFile = "Quavovex.AnIOModule" & Port
        strID = System.Guid.NewGuid().ToString

        'Generate a configuration file for the OPC server, assigning
        'it unity GUID/CLSID
        CreateServerCfgFile = ""
        CreateServerCfgFile = "<?xml version=""1.0"" encoding=""utf-8"" ?>" & vbNewLine & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<configuration>" & vbNewLine & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<appSettings>" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<!-- Server registry definitions -->" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<add key=""ClsidServer"" value=""{" & strID & "}""/>" & vbNewLine
        ' For Port "COM3" the ProgID is "Quavovex.AnIOModuleCOM3" and the current ProgID is
        ' "Quavovex.AnIOModuleCOM3.1".
        CreateServerCfgFile = CreateServerCfgFile & "<add key=""ServerProgID"" value=""" & sFile & """/>" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<add key=""CurrServerProgID"" value=""" & sFile & ".1" & """/>" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<add key=""ServerName"" value=""" & sFile & " OPC DA Server" & """/>" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<add key=""CurrServerName"" value=""" & sFile & " OPC DA Server V1" & """/>" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<add key=""CompanyName"" value=""Quavovex""/>" & vbNewLine & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<!-- Server operation definitions -->" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<add key=""UpdatePeriod"" value=""1000""/>" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<add key=""BrowseMode"" value=""REAL""/>  <!-- REAL or VIRTUAL -->" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<add key=""ValidateMode"" value=""NEVER""/>  <!-- NEVER, UNKNOWNITEMS or ALWAYS -->" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<add key=""BranchDelemitter"" value="".""/>" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<add key=""ClientUpdateMode"" value=""ManyChanges""/>" & "   <!-- ManyChanges or ManyItems -->" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "<add key=""WriteCacheUpdateMode"" value=""Generic""/>   <!-- Generic or Custom -->" & vbNewLine & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "</appSettings>" & vbNewLine
        CreateServerCfgFile = CreateServerCfgFile & "</configuration>"
    End Function

    ''' <summary>
    ''' Takes the last two characters and falls back to the last one when those are not numeric.
    ''' Examples: "COM12" gives 12, "COM3" gives "M3", then "3", so 3, and "COMX" gives 0. Port
    ''' numbers above 99 keep only their last two digits.
    ''' </summary>
    Private Function CommPortNumber(ByVal Port As String) As Integer
        Dim sData As String
        sData = Microsoft.VisualBasic.Right(Port, 2)
        If Not IsNumeric(sData) Then
            sData = Microsoft.VisualBasic.Right(sData, 1)
        End If
        If Not IsNumeric(sData) Then
            CommPortNumber = 0
        Else
            CommPortNumber = CInt(sData)
        End If
    End Function

    ''' <summary>
    ''' Opens a TCP remoting channel on port 3488 with remote requests rejected, so only local
    ''' clients are accepted. It publishes clsOPCConnection as a single shared instance at the URI
    ''' "OPCProvider". Any failure, such as the channel or port already being registered, is shown
    ''' and reported as False.
    ''' </summary>
    Private Function InitializeRemoteChannel() As Boolean
        Try
            Dim chnlProps As New System.Collections.Hashtable()
            chnlProps("port") = 3488
            chnlProps("rejectRemoteRequests") = True
            Channel = New System.Runtime.Remoting.Channels.Tcp.TcpChannel(chnlProps, Nothing, Nothing)
            System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(Channel, False)

            'Register the type being consumed - this needs to match the provider interface name!!
            System.Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(GetType(RemoteOPCProvider.clsOPCConnection), "OPCProvider", System.Runtime.Remoting.WellKnownObjectMode.Singleton)

            InitializeRemoteChannel = True
        Catch ex As Exception
            MsgBox(ex.ToString)
            InitializeRemoteChannel = False
        End Try
    End Function

    Private Sub CreateOPCProvider()
        '******************************************************************************************************
        'Intialize the OPC Server Interface for this IO Module
        ' OPCConn provides and OPC Server registration interface for the IO module
        ' OPCSvr provides the interface used to define and remove OPC data items
        '******************************************************************************************************
        Dim i As Integer
        ' The connection is created directly in this process, and OPCSvr is the item interface
        ' that the add and remove routines depend on.
        OPCConn = New RemoteOPCProvider.clsOPCConnection
        OPCSvr = OPCConn.Provider

        'Add OPC Items for each unit/loop
        For i = 0 To 7
            ' Units without a controller are skipped entirely; for the rest every slot is offered,
            ' and AddLoopOPCItems itself drops empty or unconfigured slots.
            If Not objController(i) Is Nothing Then
                Dim ii As Integer
                For ii = 0 To TRACES_PER_UNIT - 1
                    AddLoopOPCItems(i, ii)
                Next
            End If
        Next
    End Sub

    'Generic OPC read/write interface for
    ' most monitor and control values in the
    ' Thermal Loop data structure
    Private Sub AddLoopOPCItems(ByVal iUnit As Integer, ByVal iLoop As Integer)
        Dim sPrefix As String
        Dim sLoopName As String
        Dim lOPCOffs As Long

        ' One interface object is created lazily and shared by every item of every unit and loop.
        If DevIF Is Nothing Then
            DevIF = New clsGenericOPCInterface
        End If

        If OPCSvr Is Nothing Then Exit Sub

        sPrefix = UnitIni(iUnit).UnitName

        If goLoops(iUnit, iLoop) Is Nothing Then Exit Sub
        ' Slots with LoopType -1 get no items, which lets CreateOPCProvider loop over every slot
        ' blindly.
        If goLoops(iUnit, iLoop).LoopType = -1 Then Exit Sub

        ' Item names take the form UnitName.LpName.Suffix, so they change whenever the unit or
        ' loop is renamed.
        sLoopName = sPrefix & "." & goLoops(iUnit, iLoop).LpName

        'Add PV
        lOPCOffs = 256 + iLoop * 8 + iUnit
        ' Each quantity has its own 256-wide base, and unit and loop are packed as iLoop*8 +
        ' iUnit. For unit 2, loop 5 this gives PV 298, SP 554, OU 810, Mode 1066 and Units 1322.
        ' Offsets stay distinct only while iLoop*8 + iUnit is below 256. Only the setpoint passes
        ' 3 rather than 1.
        OPCSvr.AddItem(sLoopName & ".PV", lOPCOffs, 1, DevIF)

        'Add Setpoint R/W
        lOPCOffs = 512 + iLoop * 8 + iUnit
        OPCSvr.AddItem(sLoopName & ".SP", lOPCOffs, 3, DevIF)

        'Add Output
        lOPCOffs = 768 + iLoop * 8 + iUnit
        OPCSvr.AddItem(sLoopName & ".OU", lOPCOffs, 1, DevIF)

        'Add Mode
        lOPCOffs = 1024 + iLoop * 8 + iUnit
        OPCSvr.AddItem(sLoopName & ".Mode", lOPCOffs, 1, DevIF)

        'Add Engineering Units
        lOPCOffs = 1280 + iLoop * 8 + iUnit
        OPCSvr.AddItem(sLoopName & ".Units", lOPCOffs, 1, DevIF)
    End Sub

    ''' <summary>
    ''' Rebuilds the item names from the current UnitName and LpName. It must therefore be called
    ''' before a loop is renamed or set to LoopType -1; otherwise the names no longer match, or it
    ''' exits early.
    ''' </summary>
    Public Sub RemoveLoopOPCItems(ByVal iUnit As Integer, ByVal iLoop As Integer)
        Dim sPrefix As String
        Dim sLoopName As String

        If OPCSvr Is Nothing Then Exit Sub

        sPrefix = UnitIni(iUnit).UnitName

        If goLoops(iUnit, iLoop) Is Nothing Then Exit Sub
        If goLoops(iUnit, iLoop).LoopType = -1 Then Exit Sub

        sLoopName = sPrefix & "." & goLoops(iUnit, iLoop).LpName

        OPCSvr.RemoveItem(sLoopName & ".PV")
        OPCSvr.RemoveItem(sLoopName & ".SP")
        OPCSvr.RemoveItem(sLoopName & ".OU")
        OPCSvr.RemoveItem(sLoopName & ".Mode")
        OPCSvr.RemoveItem(sLoopName & ".Units")
    End Sub


#End Region


#Region "Grid Entry Context Pop-Up Dialogs"

    ''' <summary>
    ''' ClickUnitNum is zero-based for the tab page name but one-based for the grid and column
    ''' names. For example, unit 0 looks up "TabPage0", "grdData1" and "U1LpName". ClickUnitNum and
    ''' ClickLpNum are set elsewhere.
    ''' </summary>
    Private Sub mnuGauge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGauge.Click
        Try


            If ClickUnitNum < 0 Or ClickUnitNum > 7 Then Exit Sub

            Dim grdData As DataGridView
            grdData = tabDispUnits.TabPages("TabPage" & ClickUnitNum).Controls("grdData" & ClickUnitNum + 1)

            Dim sLoopName As String
            sLoopName = grdData.Rows(ClickLpNum).Cells("U" & ClickUnitNum + 1 & "LpName").Value

            ' An empty cell, including one whose value is Nothing, compares equal to "" here, so
            ' no dialog opens for a blank row.
            If sLoopName <> "" Then
                Dim LpIndex As Integer
                LpIndex = GetLpIndexFromName(sLoopName, ClickUnitNum)

                Dim myForm As frmGauge
                myForm = New frmGauge
                myForm.UnitNum = ClickUnitNum
                myForm.LpIndex = LpIndex

                myForm.lblLoopName.Text = sLoopName

                ' The timer is stopped while the modal gauge is open so that no update tick runs
                ' underneath it.
                Timer1.Enabled = False
                myForm.ShowDialog()
                Timer1.Enabled = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
            Timer1.Enabled = True
        End Try
    End Sub

    Private Sub mnuCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCal.Click
        Try


            ' Calibration accepts only units 0 to 3, while the gauge and configuration menus
            ' accept 0 to 7.
            If ClickUnitNum < 0 Or ClickUnitNum > 3 Then Exit Sub

            Dim grdData As DataGridView
            grdData = tabDispUnits.TabPages("TabPage" & ClickUnitNum).Controls("grdData" & ClickUnitNum + 1)

            Dim sLoopName As String
            sLoopName = grdData.Rows(ClickLpNum).Cells("U" & ClickUnitNum + 1 & "LpName").Value

            If sLoopName <> "" Then

                Dim LpIndex As Integer
                LpIndex = GetLpIndexFromName(sLoopName, ClickUnitNum)

                Dim myForm As frmCalib
                ' The unit and slot go in through the constructor; LpIndex is -1 when no slot name
                ' matches the grid text.
                myForm = New frmCalib(ClickUnitNum, LpIndex)

                Timer1.Enabled = False
                myForm.ShowDialog()
                Timer1.Enabled = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
            Timer1.Enabled = True
        End Try
    End Sub

    Private Sub mnuCfg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCfg.Click
        Try

            If ClickUnitNum < 0 Or ClickUnitNum > 7 Then Exit Sub

            Dim grdData As DataGridView
            grdData = tabDispUnits.TabPages("TabPage" & ClickUnitNum).Controls("grdData" & ClickUnitNum + 1)

            Dim sLoopName As String
            sLoopName = grdData.Rows(ClickLpNum).Cells("U" & ClickUnitNum + 1 & "LpName").Value

            If sLoopName <> "" Then
                Dim LpIndex As Integer
                LpIndex = GetLpIndexFromName(sLoopName, ClickUnitNum)

                Dim myForm As frmAddLoop

                ' Opens the add-loop dialog on the existing slot so that the loop can be edited.
                myForm = New frmAddLoop
                myForm.UnitNum = ClickUnitNum
                myForm.LoopNum = LpIndex

                Timer1.Enabled = False
                myForm.ShowDialog()
                Timer1.Enabled = True
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
            Timer1.Enabled = True
        End Try
    End Sub

#End Region


#Region "Main Menu File/Add Module"
    Private Sub MinimizeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MinimizeToolStripMenuItem.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim i As Integer
        Dim myAbout As frmAbout
        myAbout = New frmAbout
        myAbout.lblGUIVersion.Text = "User IF Revision B.00.0006"

        ' Shows the version reported by the first unit, in index order, that has a bus object;
        ' with none, the label keeps its designer text.
        For i = 0 To 7
            If Not objControlBus(i) Is Nothing Then
                myAbout.lblCtrlVersion.Text = "Control DLL " & objControlBus(i).Version
                Exit For
            End If
        Next
        myAbout.ShowDialog()
    End Sub
#End Region


#Region "Dispay Grid LeftClick Setup Func"
    Private Sub grdData1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdData1.CellClick
        Try


            Dim iRow As Integer
            iRow = e.RowIndex

            ' Header clicks arrive with a row index of -1 and are ignored here.
            If iRow < 0 Or iRow >= grdData1.Rows.Count Then Exit Sub

            Dim sLoopName As String
            sLoopName = grdData1.Rows(iRow).Cells("U1LpName").Value

            Dim objAddLoop As frmAddLoop
            Dim objGauge As frmGauge

            ' A named row opens the gauge for that loop on unit 0. A blank row instead claims the
            ' lowest free slot for a new loop.
            If sLoopName <> "" Then
                Dim LpIndex As Integer
                LpIndex = GetLpIndexFromName(sLoopName, 0)
                If LpIndex < 0 Or LpIndex > TRACES_PER_UNIT - 1 Then Exit Sub

                objGauge = New frmGauge
                objGauge.UnitNum = 0
                objGauge.LpIndex = LpIndex

                objGauge.lblLoopName.Text = sLoopName

                Timer1.Enabled = False
                objGauge.ShowDialog()
                Timer1.Enabled = True
            Else
                'Add a new loop to the end of the list...
                Dim LpIndex As Integer
                LpIndex = GetLowestUnusedLoop(0)
                If LpIndex < 0 Or LpIndex > TRACES_PER_UNIT - 1 Then Exit Sub

                objAddLoop = New frmAddLoop
                objAddLoop.UnitNum = 0
                objAddLoop.LoopNum = LpIndex

                Timer1.Enabled = False
                objAddLoop.ShowDialog()

                ' The OPC items are published after the dialog closes. If the slot's LoopType is
                ' still -1 at that point, nothing is added.
                AddLoopOPCItems(0, LpIndex)

                Timer1.Enabled = True
            End If

            'Update Display Grid
            UpdateGrid(0)


        Catch ex As Exception
            MsgBox(ex.ToString)
            Timer1.Enabled = True
        End Try
    End Sub
#End Region

End Class
End Namespace
