' Starts the main window of a program that drives up to eight analog IO units, each reached
' through a serial port whose name is stored per unit in the registry. The constructor does all
' start-up in a fixed order. It sets up paths and folders, chooses the language, exits if another
' instance is running, and opens the event log. It then reads the ports and per-unit ini data,
' prompts until at least one port exists, creates one control bus per numeric port, loads default
' settings, fills the loop objects and alarm globals, and finally sets up the remote channel. The
' shared arrays objControlBus, objController, UnitIni, goLoops and the alarm arrays are indexed by
' unit 0 to 7 and filled here for the rest of the program.
Imports B310CTRL
Imports System.IO
Imports Microsoft.Win32


Namespace RalmeVo
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Dim ierr As Integer = 0
    Dim TimerFlag As Boolean
    Public UpdateDelay As Integer = 3
    Public CommChkTime As Integer = 10
    Public CfgBusyFlag As Boolean = False
    ''' <summary>
    ''' Assigning Nothing to a Date gives the type's default value rather than a null reference, so
    ''' this field can never test as Is Nothing.
    ''' </summary>
    Public RestartTime As Date = Nothing
    ''' <summary>
    ''' VB array bounds are upper limits, so this holds eight entries, 0 to 7; the constructor sets
    ''' only entry 0.
    ''' </summary>
    Public TopLoopNum(7) As Integer
    Dim LastAlmUnit As Integer = 0
    ''' <summary>
    ''' Starts at -1, which matches no loop index, since loops are numbered from 0 to
    ''' TRACES_PER_UNIT - 1.
    ''' </summary>
    Dim LastAlmLoop As Integer = -1
    Dim LastAlmCnt As Integer = 0
    Dim VesselLightTimer As Integer = 0
    ''' <summary>
    ''' Both click indexes start at -1, which matches no unit (0 to 7) and no loop.
    ''' </summary>
    Dim ClickLpNum As Integer = -1
    Dim ClickUnitNum As Integer = -1
    ''' <summary>
    ''' One port name per unit, read from the registry with "none" as the default. Only a name whose
    ''' text after the first three characters is numeric gets a control bus.
    ''' </summary>
    Dim CommPort(7) As String
    
    Public Sub New()
        MyBase.New()
        Dim UnHand As clsAppExcHandler

        'This call is required by the Windows Form Designer.

        InitializeComponent()


        'Add any initialization after the InitializeComponent() call
        UnHand = New clsAppExcHandler()
        ' Registered right after InitializeComponent, so exceptions raised on the UI thread during
        ' the rest of start-up and afterwards go to clsAppExcHandler.
        AddHandler Application.ThreadException, AddressOf UnHand.Application_ThreadException
        ' The trailing backslash lets later code append "Active\" or "Locked\..." directly. Reads
        ' and writes both point at the startup folder.
        AppPath = Application.StartupPath & "\"
        READDRIVE = AppPath
        WRITEDRIVE = AppPath
        gsDefFile = AppPath & "Locked\EmptyCONTROL.DEF"
        ' The Active folder must exist before the event logger below opens Active\EventLog.log in
        ' it.
        If Not System.IO.Directory.Exists(AppPath & "Active\") Then
            System.IO.Directory.CreateDirectory(AppPath & "Active\")
        End If
        ' When this list file exists, the module's entry is appended to it once; when the file is
        ' missing, nothing is created.
        Dim QUAVOVEXReg As String = "C:\Program Files\DorvoRia\BioCommand\QUAVOVEXServerList.txt"
        If System.IO.File.Exists(QUAVOVEXReg) = True Then
            Dim sr As StreamReader
            sr = New StreamReader(QUAVOVEXReg)
            Dim RegStr As String = sr.ReadToEnd
            sr.Close()
            sr.Dispose()
            ' InStr is 1-based and returns 0 when the text is absent, so 0 means append. The
            ' leading CRLF puts the entry on its own line, and a later start finds it and writes
            ' nothing.
            If InStr(RegStr, "QUAVOVEX.AnalogIOModule.1") <= 0 Then
                Dim SWCfg As New StreamWriter(QUAVOVEXReg, True)
                SWCfg.Write(vbCrLf & "QUAVOVEX.AnalogIOModule.1")
                SWCfg.Close()
                SWCfg.Dispose()
            End If
        End If
        ' Declared as Object, so Show is bound at run time.
        Dim splash As Object = New frmSplash
        splash.Show()
        MainForm = Me
        TopLoopNum(0) = 0
        Try
            ' FillMainIni must run first because the Select below reads MainIni.Language. A value
            ' matching none of the four cases leaves RM with whatever language clsResMgr sets by
            ' default.
            FillMainIni()
            RM = New clsResMgr()            'Find out what langauage this user is using
            Select Case MainIni.Language
                Case "English"
                    RM.Language = clsResMgr.Lang.English
                Case "German"
                    RM.Language = clsResMgr.Lang.German
                Case "French"
                    RM.Language = clsResMgr.Lang.French
                Case "Spanish"
                    RM.Language = clsResMgr.Lang.Spanish
            End Select
            Dim readyToRun As Boolean = False
            'test if program is already running
            readyToRun = isProcessRunning()
            ' End stops the process at once, so no form, logger or port set up later in this
            ' constructor exists yet.
            If readyToRun Then
                End
            End If
            'close any open GUIs
            Dim processes() As Process = Process.GetProcessesByName("QUAVOVEXUtility")
            ' GetProcessesByName takes the name without extension, so every running
            ' QUAVOVEXUtility process is killed, not just one.
            For Each oProcess As Process In processes
                oProcess.Kill()
            Next

            'Create the event logger
            EvLogger = New clsQUAVOVEXEventLogger(WRITEDRIVE + "Active\EventLog.log", "NBSCTRL event log")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Status, clsQUAVOVEXEventLogger.LogTargets.Default, "frmMain Created")
            ' The filter is set after the first status event has already been written.
            EvLogger.FilterLevel = clsQUAVOVEXEventLogger.LogType.Info

            ' Any bus already in the shared array is disposed and cleared together with its
            ' controller, so each slot is empty before new buses are created below.
            For unitnum As Integer = 0 To 7
                If Not (objControlBus(unitnum) Is Nothing) Then
                    objControlBus(unitnum).Dispose()
                    objControlBus(unitnum) = Nothing
                    objController(unitnum) = Nothing
                End If
            Next

            Dim strKeyName As String = "SOFTWARE\\DorvoRia\\Analog IO Module"
            Dim keyCmdHKLM As RegistryKey
            ' CreateSubKey opens the key, or creates it if absent, with write access under HKLM.
            ' The same handle is used for SetValue inside the prompt loop, so it stays open until
            ' the Close after that loop.
            keyCmdHKLM = Registry.LocalMachine.CreateSubKey(strKeyName)
            CommPort(0) = CType(keyCmdHKLM.GetValue("Unit0 Comm Port", "none"), String)
            CommPort(1) = CType(keyCmdHKLM.GetValue("Unit1 Comm Port", "none"), String)
            CommPort(2) = CType(keyCmdHKLM.GetValue("Unit2 Comm Port", "none"), String)
            CommPort(3) = CType(keyCmdHKLM.GetValue("Unit3 Comm Port", "none"), String)
            CommPort(4) = CType(keyCmdHKLM.GetValue("Unit4 Comm Port", "none"), String)
            CommPort(5) = CType(keyCmdHKLM.GetValue("Unit5 Comm Port", "none"), String)
            CommPort(6) = CType(keyCmdHKLM.GetValue("Unit6 Comm Port", "none"), String)
            CommPort(7) = CType(keyCmdHKLM.GetValue("Unit7 Comm Port", "none"), String)

            ' A unit without a port is renamed "none", which the duplicate-name check below
            ' ignores.
            For unitnum As Integer = 0 To 7
                FillUnitIni(unitnum)
                If CommPort(unitnum) = "none" Then
                    UnitIni(unitnum).UnitName = "none"
                End If
            Next
            'Check for multiple units with the same name(which is not none) and use generic names if so.
            Dim retVal As Boolean = False
            ' Sets retVal when two different units share a name other than "none". For example, if
            ' units 2 and 5 are both named "Reactor", all eight units are renamed "Analog IO 1" to
            ' "Analog IO 8", including unused ones, and the new names are saved.
            For k2 As Integer = 0 To 7
                For k3 As Integer = 0 To 7
                    If k2 <> k3 And UnitIni(k2).UnitName = UnitIni(k3).UnitName And UnitIni(k2).UnitName <> "none" Then
                        retVal = True
                        Exit For
                    End If
                    If retVal Then Exit For
                Next
            Next
            If retVal Then
                UnitIni(0).UnitName = "Analog IO 1"
                UnitIni(1).UnitName = "Analog IO 2"
                UnitIni(2).UnitName = "Analog IO 3"
                UnitIni(3).UnitName = "Analog IO 4"
                UnitIni(4).UnitName = "Analog IO 5"
                UnitIni(5).UnitName = "Analog IO 6"
                UnitIni(6).UnitName = "Analog IO 7"
                UnitIni(7).UnitName = "Analog IO 8"
                For k2 As Integer = 0 To 7
                    SaveControlIniValue(k2, "UnitName", UnitIni(k2).UnitName)
                    ' Only pages already on tabDispUnits are retitled here. Pages added further
                    ' down take their title from UnitIni when they are added.
                    If tabDispUnits.TabPages.ContainsKey("TabPage" & k2) Then
                        tabDispUnits.TabPages("TabPage" & k2).Text = UnitIni(k2).UnitName
                    End If
                Next

            End If
            ' Repeats while all eight ports are "none". The dialog only ever fills unit 0, so a
            ' single accepted port ends the loop.
            While CommPort(0) = "none" And CommPort(1) = "none" And CommPort(2) = "none" And CommPort(3) = "none" And CommPort(4) = "none" And CommPort(5) = "none" And CommPort(6) = "none" And CommPort(7) = "none"
                Dim frmAdd As frmAddModule = New frmAddModule
                frmAdd.PortNames = CommPort
                frmAdd.ModuleName = "Analog IO 1"
                frmAdd.ShowDialog()
                If frmAdd.DialogResult = DialogResult.OK Then
                    CommPort(0) = frmAdd.Port
                    ' Writing the port to the registry means the next start reads it and skips
                    ' this prompt.
                    keyCmdHKLM.SetValue("Unit0 Comm Port", CommPort(0))
                    UnitIni(0).UnitName = frmAdd.ModuleName
                    SaveControlIniValue(0, "UnitName", UnitIni(0).UnitName)
                End If
                If CommPort(0) = "none" Then
                    ' Answering No leaves CommPort(0) at "none", so the While condition still
                    ' holds and the dialog opens again.
                    Dim res As MsgBoxResult = MsgBox("No Comm ports have been configured.  Exit the Analog IO Module program?", MsgBoxStyle.YesNo, "QUAVOVEX Analog IO")
                    If res = MsgBoxResult.Yes Then
                        End
                    End If
                End If
                frmAdd.Dispose()
                frmAdd = Nothing
            End While
            keyCmdHKLM.Close()
            Dim numPorts As Integer
            'See if the com ports are valid and create a controlbus for each.
            For jr As Integer = 0 To 7
                Dim Tunit As Integer = 0
                Dim createPoll As Boolean = False
                ' Drops the first three characters and tests the rest. "COM3" has length 4, so
                ' Right(...,1) gives "3" and port 3 is used; "COM12" gives 12. "none" gives "e",
                ' which is not numeric, so that unit gets no bus and no tab.
                If IsNumeric(Microsoft.VisualBasic.Right(CommPort(jr), Microsoft.VisualBasic.Len(CommPort(jr)) - 3)) Then
                    numPorts = CInt(Microsoft.VisualBasic.Right(CommPort(jr), Microsoft.VisualBasic.Len(CommPort(jr)) - 3))
                    objControlBus(jr) = New clsB310ControlBus(numPorts, 38400)
                    If objControlBus(jr) Is Nothing Then
                        MsgBox("Failed to create a valid control bus object for Unit " & jr + 1 & ".", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                    Else
                        ' Communication is started before the unit's tab is shown and before
                        ' Controllers(0) is read.
                        objControlBus(jr).StartComm()
                        ' Adding a page to another TabControl takes it out of tabUnits. As a
                        ' result, only units with a numeric port appear on the displayed tab
                        ' control.
                        tabDispUnits.TabPages.Add(tabUnits.TabPages.Item("TabPage" & jr))
                        tabDispUnits.TabPages("TabPage" & jr).Text = UnitIni(jr).UnitName
                        Try
                            ' Four module status flags per unit are cleared before the controller
                            ' is read.
                            For moduleNum As Integer = 0 To 3
                                ModuleStatus(jr, moduleNum) = False
                            Next

                            ' Only the first controller on each bus is used. If reading it throws,
                            ' the error is logged and the loop moves on to the next unit.
                            objController(jr) = objControlBus(jr).Controllers(0)
                            If Not (objController(jr) Is Nothing) Then objController(jr).UnitType = UnitIni(jr).UnitType
                        Catch exp As Exception
                            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.Default, exp.Message & exp.StackTrace)
                        End Try

                    End If
                End If
            Next
            ' Directory and default values are set before settings files 0 and 1 are loaded, in
            ' that order.
            SetMainDirectory()
            SetDefaultValues()
            LoadDefaultSettingsFile(0)
            LoadDefaultSettingsFile(1)
            ' Blocks the UI thread for three seconds after every bus has started communicating and
            ' before any controller is queried for Active or Loops.
            System.Threading.Thread.Sleep(3000)
            For MyUnitNum As Integer = 0 To 7
                If Not (objControlBus(MyUnitNum) Is Nothing) AndAlso Not (objController(MyUnitNum) Is Nothing) Then
                    ' As in UpdateControllerStatus, an active controller means the hardware is
                    ' there, so the settings below reach the loops.
                    If objController(MyUnitNum).Active Then bHasHdw = True
                    ' The loop objects are copied first. Then the unit's ini settings are sent,
                    ' and only after that each loop's file data, so the DLL has the unit settings
                    ' before any loop data arrives.
                    For LoopNum As Integer = 0 To TRACES_PER_UNIT - 1
                        goLoops(MyUnitNum, LoopNum) = objController(MyUnitNum).Loops(LoopNum)
                    Next
                    SendUnitIniToDLL(MyUnitNum)
                    For LoopNum As Integer = 0 To TRACES_PER_UNIT - 1
                        SendFileDBtoDLL(MyUnitNum, LoopNum)
                    Next
                End If
                ' Runs for all eight units, with or without a bus, so the alarm and shutdown
                ' globals are defined for every unit and loop.
                For ShutNum As Integer = 0 To TRACES_PER_UNIT - 1
                    gAlmShut(MyUnitNum, ShutNum) = "255"
                    ' The mask is built from the "255" just stored for this loop, so the two lines
                    ' must stay in this order.
                    BuildShutDnMask(MyUnitNum, ShutNum)
                    gAlmResumeMode(MyUnitNum, ShutNum) = 0                      'load globals that need to be set when the application is launched
                    gIsShutDown(MyUnitNum, ShutNum) = False
                Next
            Next
            If Not Registered Then ' Only make the instance once
                CreateOPCProvider()
                ' Registered takes the result of InitializeRemoteChannel. If that returns False, a
                ' later construction calls CreateOPCProvider and tries the channel again.
                Registered = InitializeRemoteChannel()
            End If
        Catch ex As Exception
            ' After showing and logging the error, the constructor returns normally. The form
            ' still opens with whatever steps finished before the failure.
            MsgBox(ex.ToString)
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.Default, ex.Message & ex.StackTrace)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only when called from Dispose(), not from finalization; the base
        ' form is disposed in both cases.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents statTime As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents statMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents statProg As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents mnuPopup As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuGauge As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCfg As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Holds TabPage0 to TabPage7. The constructor looks them up by the key "TabPage" plus the unit
    ''' number and moves them to tabDispUnits.
    ''' </summary>
    Friend WithEvents tabUnits As System.Windows.Forms.TabControl
    Friend WithEvents TabPage0 As System.Windows.Forms.TabPage
    Friend WithEvents grdData1 As System.Windows.Forms.DataGridView
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MinimizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfigurationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddModule As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents grdData2 As System.Windows.Forms.DataGridView
    Friend WithEvents grdData3 As System.Windows.Forms.DataGridView
    Friend WithEvents grdData4 As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' Every grid has the same six text columns; the U1 to U8 prefix is the only thing that
    ''' separates one unit's set from another's.
    ''' </summary>
    Friend WithEvents U1LpName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U1PV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U1UN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U1SP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U1OU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U1MD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U2LpName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U2PV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U2UN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U2SP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U2OU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U2MD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U3LpName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U3PV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U3UN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U3SP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U3OU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U3MD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U4LpName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U4PV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U4UN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U4SP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U4OU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U4MD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents grdData5 As System.Windows.Forms.DataGridView
    Friend WithEvents grdData6 As System.Windows.Forms.DataGridView
    Friend WithEvents grdData7 As System.Windows.Forms.DataGridView
    Friend WithEvents grdData8 As System.Windows.Forms.DataGridView
    Friend WithEvents U5LpName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U5PV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U5UN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U5SP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U5OU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U5MD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U6LpName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U6PV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U6UN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U6SP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U6OU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U6MD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U7LpName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U7PV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U7UN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U7SP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U7OU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U7MD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U8LpName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U8PV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U8UN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U8SP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U8OU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents U8MD As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' Shows only the pages of units whose port gave a numeric number, each titled with UnitIni's
    ''' UnitName.
    ''' </summary>
    Friend WithEvents tabDispUnits As System.Windows.Forms.TabControl
    Friend WithEvents mnuRemoveModule As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditModules As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
