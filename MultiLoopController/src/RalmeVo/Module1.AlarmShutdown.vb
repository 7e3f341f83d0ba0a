' Keeps per-loop alarm and alarm-shutdown state for controller units 0 to 3 in shared Globals
' arrays, along with assorted controller support routines. EvaluateAlarms writes each loop's
' states into gAlmActive from live values. MoveCurrentToHistory takes an acknowledged entry out of
' a unit's current-alarm file, adds it to the history and adjusts the matching state.
' ProcessShutDn checks those states against the gShutMask table that BuildShutDnMask parses from
' the '|'-separated gAlmShut string, moving target loops to control mode 0 and back. The other
' routines read default gains and the unit type from INI-style text, realign a unit's config file
' with the defaults, detect hardware modules, count running instances and request a reboot through
' Win32 calls.
Option Strict Off
Option Explicit On 
Imports B310CTRL
Imports System.Diagnostics
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting
Imports RemoteOPCProvider.clsOPCConnection


Namespace RalmeVo
Partial Module Module1

    ''' <summary>
    ''' Rewrites the unit's current-alarm file without the entry numbered idx, and appends that
    ''' entry to the history with an acknowledge time and a history index. Every current entry whose
    ''' idx matches is moved, and every other entry is written back in its original order.
    ''' </summary>
    Public Sub MoveCurrentToHistory(ByVal iunit As Integer, ByVal idx As Integer)
        Dim HisAlarms() As Globals.AlarmStruct
        Dim i As Integer
        Dim NumCur As Integer
        Dim CurAlarms() As Globals.AlarmStruct
        Dim sFile As String
        Dim sLine As String
        Dim sText As String

        Try
            Dim sOther As String
            Dim iLoop As Integer
            Dim sDesc As String
            Dim dtNow As DateTime
            Dim NumHis As Integer

            ReDim CurAlarms(0)
            ReDim HisAlarms(0)
            NumCur = 0
            i = 0
            Select Case iunit
                Case 0
                    sFile = Globals.gsAlmFile00
                Case 1
                    sFile = Globals.gsAlmFile01
                Case 2
                    sFile = Globals.gsAlmFile02
                Case 3
                    sFile = Globals.gsAlmFile03
                Case Else
                    MsgBox("Invalid Unit Number !!!" & vbCrLf & vbCrLf, MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")
            End Select
            ' Reads at most 200 current alarms; NumCur is the count filled, so a count of 0 leaves
            ' the loop empty and the file is rewritten from an empty text.
            NumCur = GetFileCurAlarms(iunit, 200, CurAlarms)
            For i = 0 To NumCur - 1
                If CurAlarms(i).idx = idx Then
                    NumHis = GetFileHisAlarms(iunit, 200, HisAlarms)
                    ' The moved entry is renumbered one past the current history count, so with 12
                    ' history entries it is stored as index 13.
                    CurAlarms(i).idx = NumHis + 1
                    dtNow = Now
                    ' The invariant culture keeps the month abbreviation in English whatever the
                    ' machine locale; the layout is day, month, four-digit year, three spaces,
                    ' then 24-hour time.
                    CurAlarms(i).TimeOfAck = dtNow.ToString("dd MMM yyyy   HH:mm:ss", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                    sLine = AlarmStructToString(CurAlarms(i))
                    AddHISData(iunit, sLine)
                    sDesc = CurAlarms(i).Description
                    iLoop = CurAlarms(i).Lpnum
                    ' The alarm kind is recognised by comparing the stored description with the
                    ' localized resource strings, so entries written under another language map to
                    ' none of these branches and leave gAlmActive unchanged.
                    If sDesc = Globals.RM.Rs("AAH") Then
                        ' A state of 16 or more becomes 48, and anything lower becomes 0. A 0 lets
                        ' EvaluateAlarms raise the state to chAlarm again if the condition still
                        ' holds, while a nonzero 48 is kept by NextAlarmState until the condition
                        ' ends.
                        If Globals.gAlmActive(iunit, iLoop).ABHiState >= 16 Then
                            Globals.gAlmActive(iunit, iLoop).ABHiState = 48
                        Else
                            Globals.gAlmActive(iunit, iLoop).ABHiState = 0
                        End If
                    ElseIf sDesc = Globals.RM.Rs("AAL") Then
                        If Globals.gAlmActive(iunit, iLoop).ABLoState >= 16 Then
                            Globals.gAlmActive(iunit, iLoop).ABLoState = 48
                        Else
                            Globals.gAlmActive(iunit, iLoop).ABLoState = 0
                        End If
                    ElseIf sDesc = Globals.RM.Rs("ADH") Then
                        If Globals.gAlmActive(iunit, iLoop).DvHiState >= 16 Then
                            Globals.gAlmActive(iunit, iLoop).DvHiState = 48
                        Else
                            Globals.gAlmActive(iunit, iLoop).DvHiState = 0
                        End If
                    ElseIf sDesc = Globals.RM.Rs("ADL") Then
                        If Globals.gAlmActive(iunit, iLoop).DvLoState >= 16 Then
                            Globals.gAlmActive(iunit, iLoop).DvLoState = 48
                        Else
                            Globals.gAlmActive(iunit, iLoop).DvLoState = 0
                        End If
                    ElseIf sDesc = Globals.RM.Rs("ACM") Then
                        If Globals.gAlmActive(iunit, iLoop).CommState >= 16 Then
                            Globals.gAlmActive(iunit, iLoop).CommState = 48
                        Else
                            Globals.gAlmActive(iunit, iLoop).CommState = 0
                        End If
                    End If
                Else
                    ' Entries that are not being acknowledged are collected, each followed by CR
                    ' LF, to become the new content of the current-alarm file.
                    sOther = AlarmStructToString(CurAlarms(i))
                    sText = sText & sOther & vbCrLf
                End If
            Next
            ' The third argument is True here; its effect depends on WriteTextFile.
            WriteTextFile(sFile, sText, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-MoveCurToHis")
            If Not Globals.EvLogger Is Nothing Then
                Globals.EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets the alarm states that the status bar rotates through, for every active loop of units 0
    ''' to 3 that have a controller: PV above ABSHighLimit or below ABSLowLimit when ABSEnable, PV
    ''' more than DEVHighLimit above or DEVLowLimit below the setpoint when DEVEnable, and
    ''' communication lost while the controller is not active. A new condition raises its state to
    ''' chAlarm, an acknowledged one keeps its state, and an ended one clears it to 0. AudAlarm
    ''' follows the audible flag of an ABS or DEV condition.
    ''' </summary>
    Public Sub EvaluateAlarms()
        Dim iUnit As Integer
        Dim iLoop As Integer
        Dim oLoop As clsB310Loop
        Dim fPV As Double
        Dim fDev As Double
        Dim bAbs As Boolean
        Dim bDev As Boolean
        Try
            For iUnit = 0 To 3
                If Not Globals.objController(iUnit) Is Nothing Then
                    For iLoop = 0 To TRACES_PER_UNIT - 1
                        oLoop = Globals.goLoops(iUnit, iLoop)
                        If oLoop Is Nothing OrElse Not oLoop.Active Then
                            ' Missing or inactive loops get a fresh AlarmStatus, so every state
                            ' and the audible flag start from their defaults whenever the loop
                            ' becomes active again.
                            Globals.gAlmActive(iUnit, iLoop) = New AlarmStatus
                        Else
                            fPV = oLoop.CurrValue
                            fDev = fPV - oLoop.SetPoint
                            With Globals.gAlmActive(iUnit, iLoop)
                                .ABHiState = NextAlarmState(.ABHiState, oLoop.ABSEnable And fPV > oLoop.ABSHighLimit)
                                .ABLoState = NextAlarmState(.ABLoState, oLoop.ABSEnable And fPV < oLoop.ABSLowLimit)
                                .DvHiState = NextAlarmState(.DvHiState, oLoop.DEVEnable And fDev > oLoop.DEVHighLimit)
                                ' DEVLowLimit is a magnitude below the setpoint. For example,
                                ' setpoint 37, PV 35.5 and DEVLowLimit 1 give fDev -1.5, which is
                                ' below -1 and raises the state.
                                .DvLoState = NextAlarmState(.DvLoState, oLoop.DEVEnable And fDev < -oLoop.DEVLowLimit)
                                ' Communication state depends only on the unit's controller, so
                                ' every active loop of a unit raises or clears it together.
                                .CommState = NextAlarmState(.CommState, Not Globals.objController(iUnit).Active)
                                bAbs = .ABHiState <> 0 Or .ABLoState <> 0
                                bDev = .DvHiState <> 0 Or .DvLoState <> 0
                                .AudAlarm = (bAbs And oLoop.ABSAudible) Or (bDev And oLoop.DEVAudible)
                            End With
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            If Not Globals.EvLogger Is Nothing Then
                Globals.EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when the condition is false. On a true condition it returns chAlarm only from
    ''' state 0, so any nonzero value is preserved while the condition lasts, including the 48 set
    ''' by MoveCurrentToHistory.
    ''' </summary>
    Private Function NextAlarmState(ByVal iState As Integer, ByVal bCondition As Boolean) As Integer
        If Not bCondition Then Return 0
        If iState = 0 Then Return AlmConstants.AlarmStates.chAlarm
        Return iState
    End Function

    ''' <summary>
    ''' Persists the loop's shutdown setting under the "ShutDown" key; gAlmShut and gShutMask are
    ''' not changed here.
    ''' </summary>
    Public Sub ChangeAlmShutDown(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal sValue As String)
        Try
            Dim sKey As String = "ShutDown"
            SaveDBValue(iUnit, iLoop, sKey, sValue, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLoopUnits")
            If Not Globals.EvLogger Is Nothing Then
                Globals.EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills gShutMask(iUnit, iLoop, n) with True for each loop n listed in gAlmShut(iUnit, iLoop).
    ''' This makes iLoop the alarming source and n the target, which is the orientation
    ''' ProcessShutDn reads.
    ''' </summary>
    Public Sub BuildShutDnMask(ByVal iUnit As Integer, ByVal iLoop As Integer)
        Dim i As Integer
        Dim iLoopNum As Integer
        Dim sDelim As String
        Dim sMask As String
        Dim sNum As String

        Try
            sDelim = "|"
            sMask = Globals.gAlmShut(iUnit, iLoop)
            For i = 0 To TRACES_PER_UNIT - 1
                Globals.gShutMask(iUnit, iLoop, i) = False
            Next
            ' The mask is cleared first, so "255" leaves this loop with no shutdown targets.
            If sMask = "255" Then
                Return
            End If
            ' Only the first 61 characters are scanned. Each number counts only when a '|' follows
            ' it, so "2|5|" sets loops 2 and 5, while in "2|5" the 5 is never applied.
            For i = 0 To 60
                Dim sChar As String = Mid(sMask, i + 1, 1)
                If sChar = "" Then
                    Return
                End If
                If sChar = sDelim Then
                    ' Non-numeric pieces and empty pieces from "||" are skipped; a number beyond
                    ' the mask bounds throws and ends up in the handler.
                    If IsNumeric(sNum) Then
                        iLoopNum = CInt(sNum)
                        Globals.gShutMask(iUnit, iLoop, iLoopNum) = True
                    End If
                    sNum = ""
                Else
                    sNum &= sChar
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-BuildShutDownMask")
            If Not Globals.EvLogger Is Nothing Then
                Globals.EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Level-triggered: the target loop iLoop is held in mode 0 while any loop of the unit that
    ''' lists it in its mask is alarming, and released when none is. BuildShutDnMask must already
    ''' have run for the source loops.
    ''' </summary>
    Public Sub ProcessShutDn(ByVal iUnit As Integer, ByVal iLoop As Integer)
        Dim bAlarm As Boolean
        Dim i As Integer
        Dim bShut As Boolean = False

        If Not Globals.goLoops(iUnit, iLoop).Active Then
            Return
        End If
        For i = 0 To TRACES_PER_UNIT - 1
            bAlarm = Globals.gAlmActive(iUnit, i).ABSHigh Or Globals.gAlmActive(iUnit, i).ABSLow Or Globals.gAlmActive(iUnit, i).DEVHigh Or Globals.gAlmActive(iUnit, i).DEVLow
            ' gShutMask is indexed source loop first, so this asks whether alarming loop i lists
            ' iLoop as a target.
            bShut = bShut Or (Globals.gShutMask(iUnit, i, iLoop) And bAlarm)
        Next
        ' gIsShutDown makes the mode change happen only on the transition. The mode in force
        ' before shutdown is saved so it can be restored when every alarm has cleared.
        If bShut And Not Globals.gIsShutDown(iUnit, iLoop) Then
            Globals.gIsShutDown(iUnit, iLoop) = True
            Globals.gAlmResumeMode(iUnit, iLoop) = Globals.goLoops(iUnit, iLoop).ControlMode
            ChangeControlMode(iUnit, iLoop, 0)
        ElseIf Not bShut And Globals.gIsShutDown(iUnit, iLoop) Then
            Globals.gIsShutDown(iUnit, iLoop) = False
            ChangeControlMode(iUnit, iLoop, Globals.gAlmResumeMode(iUnit, iLoop))
        End If
    End Sub

    ''' <summary>
    ''' One-shot variant: each active target listed in the source loop's gAlmShut that is not off
    ''' has its mode saved in gAlmResumeMode and is set to mode 0. gIsShutDown is not set here, so
    ''' nothing in this routine restores the targets.
    ''' </summary>
    Public Sub AlmShutDown(ByVal iUnit As Integer, ByVal iLoop As Integer)
        Dim i As Integer
        Dim sDelim As String
        Dim sMask As String
        Dim sNum As String

        Try
            sDelim = "|"
            sMask = Globals.gAlmShut(iUnit, iLoop)
            If sMask = "255" Then
                Return
            End If
            For i = 0 To 60
                Dim sChar As String = Mid(sMask, i + 1, 1)
                If sChar = "" Then
                    Return
                End If
                If sChar = sDelim Then
                    ' The same gAlmResumeMode slot is written by ProcessShutDn, so the later of
                    ' the two callers decides which mode is restored.
                    If Globals.goLoops(iUnit, CInt(sNum)).Active AndAlso Globals.goLoops(iUnit, CInt(sNum)).ControlMode <> clsB310Loop.ContMode.CM_OFF Then
                        Globals.gAlmResumeMode(iUnit, CInt(sNum)) = Globals.goLoops(iUnit, CInt(sNum)).ControlMode
                        ChangeControlMode(iUnit, CInt(sNum), 0)
                    End If
                    sNum = ""
                Else
                    sNum &= sChar
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-AlmShutDown")
            If Not Globals.EvLogger Is Nothing Then
                Globals.EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' GetProcessesByName includes the calling process, so a count above one means at least one
    ''' other process has the same executable name.
    ''' </summary>
    Public Function isProcessRunning() As Boolean
        Dim bRunning As Boolean = False
        Dim aProcs() As Process
        Dim sModule As String = Process.GetCurrentProcess.MainModule.ModuleName
        Dim sName As String = Path.GetFileNameWithoutExtension(sModule)
        aProcs = Process.GetProcessesByName(sName)
        If aProcs.Length > 1 Then
            bRunning = True
        End If
        Return bRunning
    End Function

    ''' <summary>
    ''' Derives a gas-flow loop's limits from its full scale. For a scale of 10 this gives one
    ''' decimal place, CalFlowRate 10/60 ≈ 0.167 and FilterBand 0.15; a scale of 5 or less gets two
    ''' decimals.
    ''' </summary>
    Private Sub SetGasFloParams(ByRef LpCfg As clsLoopConfig, ByVal Scale As Single)
        With LpCfg
            If Scale <= 5 Then
                .DecimalPlaces = 2
            Else
                .DecimalPlaces = 1
            End If
            .Units = "SLPM"
            .OnModeScale = Scale
            .SetpointHighLimit = Scale
            .CascadeHighLimit = Scale
            .DisplayHighLimit = Scale
            .TrendHigh = Scale
            .CalFlowRate = Scale / 60
            .FilterBand = 0.015 * Scale
            .FilterGain = 0.25
            .ABSHigh = Scale
            .DEVHigh = Scale
            .DEVLow = Scale
        End With
    End Sub

    ''' <summary>
    ''' Resets a loop to an unassigned state. Every Change call but the last passes False for its
    ''' final argument, and only ChangeLoopType receives the caller's Flush value.
    ''' </summary>
    Public Sub RemoveLoop(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal Flush As Boolean)
        ' OPC items are removed only when an OPC connection exists and has fewer than two
        ' connections.
        If Not Globals.OPCConn Is Nothing AndAlso Globals.OPCConn.ConnCount < 2 Then
            Globals.MainForm.RemoveLoopOPCItems(iUnit, iLoop)
        End If
        ChangeLoopActive(iUnit, iLoop, 0, False)
        ChangeLoopName(iUnit, iLoop, "None", False)
        ChangeLoopOutputAssignment(iUnit, iLoop, 1, 255, 0, 0, False)
        ChangeLoopOutputAssignment(iUnit, iLoop, 0, 255, 0, 0, False)
        ChangeLoopInputAssignment(iUnit, iLoop, 255, 0, 0, False)
        ChangeLoopInputType(iUnit, iLoop, CStr(0), False)
        ChangeLoopOutputType(iUnit, iLoop, 0, CStr(0), False)
        ChangeLoopOutputType(iUnit, iLoop, 1, CStr(0), False)
        ChangeLoopType(iUnit, iLoop, CStr(-1), Flush)
    End Sub

    ''' <summary>
    ''' Enables SeShutdownPrivilege on this process's token and then calls ExitWindowsEx. Each
    ''' failure shows a message and returns before the reboot is requested.
    ''' </summary>
    Public Sub RebootComputer()
        Dim hProc As Integer = GetCurrentProcess()
        Dim bResult As Boolean
        Dim tkp As TOKEN_PRIVILEGES
        Dim tLuid As LUID
        Dim hToken As Integer

        ' The access mask passed here must allow the token to be adjusted, or
        ' AdjustTokenPrivileges below fails.
        bResult = OpenProcessToken(hProc, 40, hToken)
        If Not bResult Then
            MsgBox("OpenProcessToken failed.")
            bResult = CloseHandle(hProc)
            Exit Sub
        End If
        ' An empty system name looks up the privilege on the local machine.
        bResult = LookupPrivilegeValue("", "SeShutdownPrivilege", tLuid)
        If Not bResult Then
            MsgBox("LookupPrivilege failed.")
            bResult = CloseHandle(hToken)
            bResult = CloseHandle(hProc)
            Exit Sub
        End If
        tkp.PrivilegeCount = 1
        tkp.theLuid = tLuid
        tkp.Attributes = 2
        bResult = AdjustTokenPrivileges(hToken, 0, tkp, 0, 0, 0)
        If Not bResult Then
            MsgBox("Adjust Privileges failed.")
            bResult = CloseHandle(hToken)
            bResult = CloseHandle(hProc)
            Exit Sub
        End If
        bResult = ExitWindowsEx(6, 0)
        If Not bResult Then
            MsgBox("Reboot failed")
        End If
    End Sub

    ''' <summary>
    ''' Opens an existing file and asks the OS to write its cached buffers to disk. A missing file
    ''' throws, and the exception text is shown instead.
    ''' </summary>
    Public Sub FlushFileToDisk(ByVal sPath As String)
        Dim bResult As Boolean
        Dim fs As FileStream

        Try
            fs = New FileStream(sPath, FileMode.Open)
            If Not fs Is Nothing Then
                bResult = FlushFileBuffers(fs.Handle.ToInt32)
                If Not bResult Then
                    MsgBox("Flush To Disk failed")
                End If
                fs.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up a default gain in Locked\DefGains.DEF by a path-like key. For example, unit type 2
    ''' in Ferm mode with vessel 3, loop type 3 and gain "PGain" gives
    ''' "UnitType2/Ferm/Vessel3/pH/PGain=". "NormConst" omits the vessel segment, and loop types
    ''' other than 0, 1, 3, 4 and 14 add no type segment.
    ''' </summary>
    Public Function GetDefGain(ByVal UnitType As Integer, ByVal FermMode As Boolean, ByVal LoopType As Integer, ByVal VesselSize As Integer, ByVal Gain As String) As Single
        Dim iPos As Integer
        Dim sText As String
        Dim sKey As String = "UnitType" & CStr(UnitType) & "/"

        If FermMode Then
            sKey &= "Ferm/"
        Else
            sKey &= "Cell/"
        End If
        If Gain <> "NormConst" Then
            sKey = sKey & "Vessel" & CStr(VesselSize) & "/"
        End If
        If LoopType = 0 Then
            sKey &= "Temp/"
        ElseIf LoopType = 1 Then
            sKey &= "Agit/"
        ElseIf LoopType = 3 Then
            sKey &= "pH/"
        ElseIf LoopType = 4 Then
            sKey &= "DO/"
        ElseIf LoopType = 14 Then
            sKey &= "RedOx/"
        End If
        sKey = sKey & Gain & "="
        sText = LoadIniFile(Globals.AppPath & "Locked\DefGains.DEF")
        ' InStr finds the first occurrence of the key text anywhere in the file.
        iPos = InStr(sText, sKey)
        If iPos > 0 Then
            ' iPos moves to the '=' of the key, so the Right call keeps exactly the text after it.
            ' For "A=1.5" followed by CR with the key at position 1, iPos becomes 2 and the
            ' remainder starts with "1.5".
            iPos = iPos + Len(sKey) - 1
            sText = Right(sText, Len(sText) - iPos)
            iPos = InStr(sText, vbCr)
            ' The value must end at a CR and be non-empty; a value on the file's last line without
            ' a CR, an empty value or a non-numeric value returns 0.
            If iPos > 1 Then
                sText = Left(sText, iPos - 1)
                If IsNumeric(sText) Then
                    Return CSng(sText)
                End If
                Return 0
            End If
            Return 0
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Writes Str as 16-bit little-endian characters followed by a two-byte zero terminator. "AB"
    ''' gives 65,0,66,0,0,0, so OutArray needs an upper bound of at least 2×length+1.
    ''' </summary>
    Public Sub BuildUnicodeArray(ByVal Str As String, ByRef OutArray() As Byte)
        Dim i As Integer
        Dim iLen As Integer = Len(Str)

        If UBound(OutArray, 1) < iLen * 2 + 1 Then
            MsgBox("Cannot fit string in buffer")
            Exit Sub
        End If
        For i = 0 To iLen - 1
            ' Asc gives the character's code in the current code page; it is stored as the low
            ' byte with a zero high byte.
            OutArray(i * 2) = CByte(Asc(Mid(Str, i + 1, 1)))
            OutArray(i * 2 + 1) = 0
        Next
        OutArray(iLen * 2) = 0
        OutArray(iLen * 2 + 1) = 0
    End Sub

    ''' <summary>
    ''' Rebuilds CONTROL{iUnit}.CFG so its lines follow the default file's order, keeping config
    ''' lines whose key or header matches and inserting defaults elsewhere. Config lines left over
    ''' after the last default are not written.
    ''' </summary>
    Public Sub ValidateConfigFile(ByVal iUnit As Integer)
        Dim sCfgFile As String
        Dim sCfgLine As String
        Dim sDefFile As String
        Dim sDefLine As String
        Dim iPos As Integer
        Dim srCfg As StreamReader
        Dim srDef As StreamReader
        Dim sTempFile As String
        Dim bValid As Boolean = True

        sCfgFile = Globals.WRITEDRIVE & "Active\CONTROL" & CStr(iUnit) & ".CFG"
        sDefFile = Globals.gsDefFile
        sTempFile = Globals.WRITEDRIVE & "Active\TEMP.CFG"
        ' The config and default files must exist; there is no handler here, so a missing file
        ' throws to the caller.
        srCfg = New StreamReader(sCfgFile)
        srDef = New StreamReader(sDefFile)
        Dim swTemp As New StreamWriter(sTempFile)
        ' The config files are CRLF text on every platform; GetString reads up to each CR.
        swTemp.NewLine = vbCrLf
        sDefLine = srDef.ReadLine
        sCfgLine = srCfg.ReadLine
        ' Each default line is matched against the current config line by its key up to "=", or by
        ' its section header up to "]". A config line is consumed only on a match. On a mismatch
        ' the default is written and the same config line is tried against the next default.
        ' Blank config lines are skipped; only the end of a file ends its lines.
        While Not sDefLine Is Nothing
            While Not sCfgLine Is Nothing AndAlso sCfgLine.Length = 0
                sCfgLine = srCfg.ReadLine
            End While
            If sCfgLine Is Nothing Then
                swTemp.WriteLine(sDefLine)
                bValid = False
            Else
                iPos = InStr(sDefLine, "=")
                ' A default line with neither '=' nor a ']' after its first character is dropped
                ' from the output and consumes no config line.
                If iPos = 0 Then
                    iPos = InStr(sDefLine, "]")
                    If iPos > 1 Then
                        If Left(sDefLine, iPos) = Left(sCfgLine, iPos) Then
                            swTemp.WriteLine(sCfgLine)
                            sCfgLine = srCfg.ReadLine
                        Else
                            swTemp.WriteLine(sDefLine)
                            bValid = False
                        End If
                    End If
                ElseIf Left(sDefLine, iPos) = Left(sCfgLine, iPos) Then
                    swTemp.WriteLine(sCfgLine)
                    sCfgLine = srCfg.ReadLine
                Else
                    swTemp.WriteLine(sDefLine)
                    bValid = False
                End If
            End If
            sDefLine = srDef.ReadLine
        End While
        ' The readers are closed before the config file is deleted and replaced from the temporary
        ' file, which is then removed.
        srCfg.Close()
        srDef.Close()
        swTemp.Flush()
        swTemp.Close()
        DeleteFile(sCfgFile)
        FileCopy(sTempFile, sCfgFile)
        DeleteFile(sTempFile)
        If Not bValid Then
            MsgBox("Portions of the config file were not valid and may have been replaced by defaults.")
        End If
    End Sub

    ''' <summary>
    ''' Every DO, pH, SSDO or SSPH loop of units 0 to 3 that is in automatic mode is switched to
    ''' mode 0. Each goLoops entry must be set, because none is checked for Nothing.
    ''' </summary>
    Public Sub SetNormalMode()
        Dim lType As clsB310Loop.LpType
        Dim iUnit As Integer
        For iUnit = 0 To 3
            Dim iLoop As Integer
            For iLoop = 0 To TRACES_PER_UNIT - 1
                lType = Globals.goLoops(iUnit, iLoop).LoopType
                If (lType = clsB310Loop.LpType.LT_DO Or lType = clsB310Loop.LpType.LT_PH Or lType = clsB310Loop.LpType.LT_SSDO Or lType = clsB310Loop.LpType.LT_SSPH) AndAlso Globals.goLoops(iUnit, iLoop).ControlMode = clsB310Loop.ContMode.CM_AUTO Then
                    ChangeControlMode(iUnit, iLoop, 0)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns the UnitType value from the [CONTROLLER] section of CONTROL0.CFG, or 0 when the file
    ''' or the section is missing.
    ''' </summary>
    Public Function GetCurrentUnitType() As Integer
        Dim iPos As Integer
        Dim iLen As Integer
        Dim sFile As String = "CONTROL0.CFG"

        ' Dir returns the matching file name or an empty string, and the upper-case comparison
        ' makes the existence check ignore case.
        If UCase(Dir(Globals.WRITEDRIVE & "Active\" & sFile, FileAttribute.Normal)) <> UCase(sFile) Then
            Return 0
        End If
        Dim sText As String = LoadIniFile(Globals.WRITEDRIVE & "Active\" & sFile)
        iPos = InStr(sText, "[CONTROLLER]")
        If iPos = 0 Then
            Return 0
        End If
        ' The slice starts 14 characters after the header's start, past "[CONTROLLER]" and its CR
        ' LF. With the header at position 1, the text starts at position 15.
        iLen = Len(sText) - (iPos + Len("[CONTROLLER]") + 2)
        If iLen > 0 Then
            sText = Mid(sText, iPos + Len("[CONTROLLER]") + 2, iLen)
        Else
            Return 0
        End If
        ' GetString finds the key in the remaining text, so a UnitType in a later section can be
        ' found too; a non-numeric value makes CInt throw to the caller.
        Return CInt(GetString(sText, "UnitType"))
    End Function

    ''' <summary>
    ''' Sets the four hardware flags from controller 0's modules only: slot 5 is analog I/O, 7 is
    ''' auxiliary analog I/O, 1 is pH/DO and 6 is auxiliary pH/DO. When controller 0 is Nothing, the
    ''' flags keep their previous values.
    ''' </summary>
    Public Sub GetInstalledHardware()
        If Not Globals.objController(0) Is Nothing Then
            Dim oModule As clsB310HdwModule = Globals.objController(0).HdwModules(5)
            If Not oModule Is Nothing Then
                Globals.AnalogIOInstalled = oModule.Active
            Else
                Globals.AnalogIOInstalled = False
            End If
            oModule = Globals.objController(0).HdwModules(7)
            If Not oModule Is Nothing Then
                Globals.AuxAnalogIOInstalled = oModule.Active
            Else
                Globals.AuxAnalogIOInstalled = False
            End If
            oModule = Globals.objController(0).HdwModules(1)
            If Not oModule Is Nothing Then
                Globals.pHDOInstalled = oModule.Active
            Else
                Globals.pHDOInstalled = False
            End If
            oModule = Globals.objController(0).HdwModules(6)
            If Not oModule Is Nothing Then
                Globals.AuxpHDOInstalled = oModule.Active
            Else
                Globals.AuxpHDOInstalled = False
            End If
        End If
    End Sub
End Module
End Namespace
