' Display side of the main form: it fills one grid per unit with loop values, shows controller and
' module communication state and a rotating alarm message in the status bar, and sounds an audible
' alarm. State is shared through goLoops, gAlmActive, objController, ModuleStatus and the tick
' counters gAlm5Sec, LastAlmCnt, LastAlmUnit and LastAlmLoop. Load sets up the grids, calls
' UpdateControllerStatus and then enables Timer1. Each MainUpdate1 call refreshes status and
' alarms before it builds the alarm text. Closing asks for confirmation, turns off every loop that
' is not already Off, disposes the control buses and then calls EndProgram.
Imports B310CTRL
Imports B310CTRL.clsQUAVOVEXEventLogger
Imports B310CTRL.clsB310Loop
Imports B310CTRL.clsQUAVOVEXEventLogger.LogType
Imports B310CTRL.clsQUAVOVEXEventLogger.LogTargets
Imports B310CTRL.clsB310HdwModule.ModIDType
Imports B310CTRL.clsB310HdwModule.IOType
Imports B310CTRL.clsB310Loop.ContMode
Imports B310CTRL.clsB310HdwModule

Namespace RalmeVo
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Resets the log-off countdown, records the requested screen and closes every open child form.
    ''' Errors are shown in a critical message box and also logged when a logger exists.
    ''' </summary>
    Public Sub ChangeScreen(ByVal iScrn As Integer)
        Try
            Dim msg As String = ""
            Dim title As String = ""

            Dim MchtoClose As Integer

            MchtoClose = 0
            LogOffTimer = 0

            CurrentScreen = iScrn

            'close other tasks that are already open
            ierr = ierr + 10
            ' The step counter ierr is raised by 10 before the forms are closed.
            modForms.CloseAllForms()

        Catch ex As Exception
            MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-ChangeScreen") ' display error message
            If EvLogger IsNot Nothing Then _
            EvLogger.LogEvent(Errors, FileLog Or EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Writes the given text to the status bar. A failure is only logged and never shown, so
    ''' callers can use this freely from timer code.
    ''' </summary>
    Public Sub ChangeErrorMsg(ByVal sdesc As String)

        Try
            Me.statMsg.Text = sdesc
        Catch ex As Exception
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(LogType.Errors, LogTargets.FileLog Or _
                                                                    LogTargets.EventLog, ex.Message & ex.StackTrace)  'log the error
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation before closing, then puts all loops into Off and releases the
    ''' controllers. The answer starts at 7, which is the value of MsgBoxResult.No.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim ctrlnum, lpnum As Integer
            Dim answer As Long = 7

            Timer1.Enabled = False
            If OPCConn IsNot Nothing Then
                ' The OPC warning appears only when more than one connection is counted.
                If OPCConn.ConnCount > 1 Then
                    answer = MsgBox("There are one or more OPC clients connected.  " + _
                                    "Are you sure you want to close the Analog IO Module program?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "QUAVOVEX Analog Input/Output Module")
                    If answer = MsgBoxResult.No Then
                        e.Cancel = True
                        Timer1.Enabled = True
                        Exit Sub
                    End If
                End If
            End If
            ' If the OPC prompt was never shown, answer is still 7 (No), so the plain confirmation
            ' is asked here. A Yes (6) from the OPC prompt skips this second question.
            If answer = MsgBoxResult.No Then
                answer = MsgBox("Are you sure you want to close the Analog IO Module program?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "QUAVOVEX Analog Input/Output Module")
            End If
            ' Cancelling restarts Timer1, which was stopped at the top. Exit Sub inside the Try
            ' also skips the EndProgram call at the bottom.
            If answer = MsgBoxResult.No Then
                e.Cancel = True
                Timer1.Enabled = True
                Exit Sub
            End If
            ctrlnum = 0
            lpnum = 0

            If EvLogger IsNot Nothing Then _
            EvLogger.LogEvent(Note, FileLog, "frmMain Closing")
            If Timer1.Enabled Then Timer1.Enabled = False

            ' Walks all 8 controllers and every trace. Any loop not already in CM_OFF is saved as
            ' CM_OFF through SaveDBValue before the objects are released.
            For ctrlnum = 0 To 7
                For lpnum = 0 To TRACES_PER_UNIT - 1
                    If goLoops(ctrlnum, lpnum) IsNot Nothing Then
                        If goLoops(ctrlnum, lpnum).ControlMode <> B310CTRL.clsB310Loop.ContMode.CM_OFF Then
                            SaveDBValue(ctrlnum, lpnum, "ControlMode", ContMode.CM_OFF, True)

                        End If
                    End If
                Next
            Next

            ' Controller references are only dropped, while control buses are disposed first. Both
            ' slots end as Nothing.
            For ctrlnum = 0 To 7
                If objController(ctrlnum) IsNot Nothing Then
                    objController(ctrlnum) = Nothing
                End If
                If objControlBus(ctrlnum) IsNot Nothing Then
                    objControlBus(ctrlnum).Dispose()
                    objControlBus(ctrlnum) = Nothing
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-Closing") ' display error message
            If EvLogger IsNot Nothing Then _
            EvLogger.LogEvent(Errors, FileLog Or EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
        ' EndProgram is outside the Try, so it runs even when the shutdown steps above throw. It
        ' is skipped only when the close is cancelled.
        EndProgram()
    End Sub

    ''' <summary>
    ''' Sets the tabs to owner drawing and prepares the eight unit grids. It then takes the first
    ''' status snapshot before the timer starts.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim nCol As Integer
            Dim nColCount As Integer = 0
            Me.tabDispUnits.DrawMode = TabDrawMode.OwnerDrawFixed
            UnitNumber = 0

            If EvLogger IsNot Nothing Then _
            EvLogger.LogEvent(Note, FileLog, "frmMain Load")

            ' Each grid gets the same setup: no column sorting, whole-column selection and no
            ' initial selection. Without this, the rows that UpdateGrid writes by index could be
            ' reordered by the user.
            With Me.grdData1
                For nCol = 0 To .ColumnCount - 1
                    .Columns(nCol).SortMode = DataGridViewColumnSortMode.NotSortable
                Next nCol
                .SelectionMode = DataGridViewSelectionMode.FullColumnSelect
                .ClearSelection()
            End With

            With Me.grdData2
                For nCol = 0 To .ColumnCount - 1
                    .Columns(nCol).SortMode = DataGridViewColumnSortMode.NotSortable
                Next nCol
                .SelectionMode = DataGridViewSelectionMode.FullColumnSelect
                .ClearSelection()
            End With

            With Me.grdData3
                For nCol = 0 To .ColumnCount - 1
                    .Columns(nCol).SortMode = DataGridViewColumnSortMode.NotSortable
                Next nCol
                .SelectionMode = DataGridViewSelectionMode.FullColumnSelect
                .ClearSelection()
            End With

            With Me.grdData4
                For nCol = 0 To .ColumnCount - 1
                    .Columns(nCol).SortMode = DataGridViewColumnSortMode.NotSortable
                Next nCol
                .SelectionMode = DataGridViewSelectionMode.FullColumnSelect
                .ClearSelection()
            End With

            With Me.grdData5
                For nCol = 0 To .ColumnCount - 1
                    .Columns(nCol).SortMode = DataGridViewColumnSortMode.NotSortable
                Next nCol
                .SelectionMode = DataGridViewSelectionMode.FullColumnSelect
                .ClearSelection()
            End With

            With Me.grdData6
                For nCol = 0 To .ColumnCount - 1
                    .Columns(nCol).SortMode = DataGridViewColumnSortMode.NotSortable
                Next nCol
                .SelectionMode = DataGridViewSelectionMode.FullColumnSelect
                .ClearSelection()
            End With

            With Me.grdData7
                For nCol = 0 To .ColumnCount - 1
                    .Columns(nCol).SortMode = DataGridViewColumnSortMode.NotSortable
                Next nCol
                .SelectionMode = DataGridViewSelectionMode.FullColumnSelect
                .ClearSelection()
            End With

            With Me.grdData8
                For nCol = 0 To .ColumnCount - 1
                    .Columns(nCol).SortMode = DataGridViewColumnSortMode.NotSortable
                Next nCol
                .SelectionMode = DataGridViewSelectionMode.FullColumnSelect
                .ClearSelection()
            End With

            ' Any exception in this block is swallowed by the bare Catch. Execution still
            ' continues to the lines that start the timer.
            Call UpdateControllerStatus()

            UnitNumber = 0
        Catch

        End Try

        RestartTime = Now
        ' This clears any communication message that UpdateControllerStatus just wrote, so the
        ' status bar starts empty.
        ChangeErrorMsg("")
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Shows the current local time in the status strip.
    ''' </summary>
    Private Sub GetTime()
        Dim CurrentTime As Date
        Dim SimplifiedTime As String

        Try
            CurrentTime = Date.Now
            ' The invariant culture keeps the month abbreviation in English whatever the machine
            ' locale. The pattern gives a two-digit day, a short month, a four-digit year, three
            ' spaces and a 24-hour time.
            SimplifiedTime = CurrentTime.ToString("dd MMM yyyy   HH:mm", System.Globalization.DateTimeFormatInfo.InvariantInfo)

            statTime.Text = SimplifiedTime
            statTime.Visible = True
        Catch ex As Exception
            MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-GetTime") ' display error message
            If EvLogger IsNot Nothing Then _
            EvLogger.LogEvent(Errors, FileLog Or EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Periodic update: refreshes controller status and alarm states, then every third call may
    ''' play the alarm sound, and every fifth call picks one alarm to show.
    ''' </summary>
    Private Sub MainUpdate1()

        Dim unitcnt As Integer = 0

        Dim loopcnt As Integer = 0
        Dim i As Integer = 0
        Dim almcnt As Integer = 0
        Dim msg As String
        Dim inow As Date = Now

        Dim VarDbl As Double = 0
        Dim VarNum As Integer = 0
        Try
            UpdateControllerStatus()
            EvaluateAlarms()

            unitcnt = 0
            ' gAlm5Sec counts calls, and the sound check runs when it reaches 3, after which it
            ' resets to 0.
            gAlm5Sec = gAlm5Sec + 1
            If gAlm5Sec >= 3 Then
                gAlm5Sec = 0

                unitcnt = 0
                Do While unitcnt < 4
                    loopcnt = 0
                    Do While loopcnt < TRACES_PER_UNIT
                        ' The first loop with an audible alarm raises both volumes and starts
                        ' Alarm.wav asynchronously. Setting unitcnt to 4 and exiting the inner Do
                        ' ends both loops, so at most one sound is started per pass.
                        If gAlmActive(unitcnt, loopcnt).AudAlarm Then
                            Try
                                ' Both volume calls pass -1 (all bits set) as the volume value.
                                VarNum = auxSetVolume(0, -1)
                                VarNum = waveOutSetVolume(0, -1)
                                VarNum = PlaySound(READDRIVE & "Locked\Alarm.wav", 0, (SND_FILENAME Or SND_ASYNC))
                            Catch ex As Exception
                                ' A failure to play is reported, but the rest of the update still
                                ' runs.
                                MsgBox("Error Playing alarm sound file.")
                            End Try
                            unitcnt = 4
                            Exit Do
                        End If
                        loopcnt = loopcnt + 1
                    Loop
                    unitcnt = unitcnt + 1
                Loop
            End If

            'create the alarm string 
            almcnt = 0
            ' LastAlmCnt counts calls. The alarm text is rebuilt only on every fifth call.
            LastAlmCnt = LastAlmCnt + 1
            If LastAlmCnt >= 5 Then
                LastAlmCnt = 0
                msg = ""
                unitcnt = LastAlmUnit
                ' Round-robin search that starts just after the last loop reported. Each outer
                ' pass steps TRACES_PER_UNIT times from LastAlmLoop and wraps exactly once into
                ' the next unit, so four passes cover all four units. Example: starting at unit 3
                ' on the last trace, the first step wraps loopcnt to 0 and unitcnt to 4, which
                ' becomes 0.
                Do While almcnt < 4 And msg = ""
                    loopcnt = LastAlmLoop
                    For i = 0 To TRACES_PER_UNIT - 1
                        loopcnt = loopcnt + 1
                        If loopcnt > TRACES_PER_UNIT - 1 Then
                            loopcnt = 0
                            unitcnt = unitcnt + 1
                            If unitcnt > 3 Then unitcnt = unitcnt - 4
                        End If
                        ' Only one state is reported per loop, checked in fixed priority: absolute
                        ' high, absolute low, deviation high, deviation low, then communication.
                        ' Saving the position makes the next search begin after this loop, so
                        ' several alarms take turns on the status bar.
                        If gAlmActive(unitcnt, loopcnt).ABHiState = AlmConstants.AlarmStates.chAlarm Then
                            msg = "Unit " & unitcnt + 1 & ", " & goLoops(unitcnt, loopcnt).LpName & " --- " & RM.Rs("AAH")
                            LastAlmUnit = unitcnt
                            LastAlmLoop = loopcnt
                            Exit For
                        ElseIf gAlmActive(unitcnt, loopcnt).ABLoState = AlmConstants.AlarmStates.chAlarm Then
                            msg = "Unit " & unitcnt + 1 & ", " & goLoops(unitcnt, loopcnt).LpName & " --- " & RM.Rs("AAL")
                            LastAlmUnit = unitcnt
                            LastAlmLoop = loopcnt
                            Exit For
                        ElseIf gAlmActive(unitcnt, loopcnt).DvHiState = AlmConstants.AlarmStates.chAlarm Then
                            msg = "Unit " & unitcnt + 1 & ", " & goLoops(unitcnt, loopcnt).LpName & " --- " & RM.Rs("ADH")
                            LastAlmUnit = unitcnt
                            LastAlmLoop = loopcnt
                            Exit For
                        ElseIf gAlmActive(unitcnt, loopcnt).DvLoState = AlmConstants.AlarmStates.chAlarm Then
                            msg = "Unit " & unitcnt + 1 & ", " & goLoops(unitcnt, loopcnt).LpName & " --- " & RM.Rs("ADL")
                            LastAlmUnit = unitcnt
                            LastAlmLoop = loopcnt
                            Exit For
                        ElseIf gAlmActive(unitcnt, loopcnt).CommState = AlmConstants.AlarmStates.chAlarm Then
                            msg = "Unit " & unitcnt + 1 & ", " & goLoops(unitcnt, loopcnt).LpName & " --- " & RM.Rs("ACM")
                            LastAlmUnit = unitcnt
                            LastAlmLoop = loopcnt
                            Exit For
                        End If
                    Next
                    ' When no alarm is found in all four passes, msg stays empty and the saved
                    ' position is unchanged.
                    almcnt = almcnt + 1
                Loop

                ' For B467 or B468 unit types, the first seven characters of the "Unit n," prefix
                ' are dropped, so only the loop name and alarm text remain.
                If Strings.Left(msg, 4) = "Unit" And (UnitIni(0).UnitType = enUnitType.B467 Or UnitIni(0).UnitType = enUnitType.B468) Then msg = Strings.Right(msg, Len(msg) - 7)
                ' The alarm text is written only when the status bar is empty.
                ' UpdateControllerStatus clears the bar at the start of each call, so a
                ' communication-loss message it sets wins over alarm text.
                If statMsg.Text = "" Then
                    MainForm.ChangeErrorMsg(msg)
                End If
            End If ' 5 second time
        Catch ex As Exception

            ' Timer1 is stopped before the modal error box and is not re-enabled here.
            Timer1.Enabled = False
            MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-MainUpdate1") ' display error message
            If EvLogger IsNot Nothing Then _
            EvLogger.LogEvent(Errors, FileLog Or EventLog, ex.Message & ex.StackTrace)

        Finally
        End Try

    End Sub

    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If EvLogger IsNot Nothing Then _
            EvLogger.LogEvent(Note, FileLog, "frmMain Activated")

    End Sub

    ''' <summary>
    ''' Rewrites one unit's grid so it shows its active loops in trace order, followed by one blank
    ''' trailing row.
    ''' </summary>
    Private Sub UpdateGrid(ByVal UnitNum As Integer)
        Dim grdData As DataGridView

        Dim LoopCount As Integer = 0
        Dim loopcnt As Integer = 0
        Dim RowCount As Integer


        'get the number of active grid rows
        Do While loopcnt <= TRACES_PER_UNIT - 1
            ' This count runs before the Try, so any failure in reading goLoops here is not caught
            ' by this method.
            If goLoops(UnitNum, loopcnt).Active Then
                LoopCount = LoopCount + 1
            End If
            loopcnt = loopcnt + 1
        Loop

        Try
            ' Tab pages are numbered from 0, but grids and cell-name prefixes from 1. For example,
            ' unit 0 lives on "TabPage0" in "grdData1", with cells such as "U1PV".
            grdData = tabDispUnits.TabPages("TabPage" & CStr(UnitNum)).Controls("grdData" & CStr(UnitNum + 1))
            If grdData IsNot Nothing Then grdData.SuspendLayout()
            ' The row count is the number of active loops plus one, which gives the blank last
            ' row.
            If grdData.RowCount <> LoopCount + 1 Then
                grdData.RowCount = LoopCount + 1
            End If

            ' Page height is set to the active rows plus two row heights. For example, 3 active
            ' loops with a 22-pixel template row give 110.
            If tabDispUnits.TabPages("TabPage" & CStr(UnitNum)).Height <> (LoopCount + 2) * grdData.RowTemplate.Height Then
                tabDispUnits.TabPages("TabPage" & CStr(UnitNum)).Height = (LoopCount + 2) * (grdData.RowTemplate.Height)
            End If

            loopcnt = 0
            RowCount = 0
            ' Inactive loops are skipped without using a row, so rows stay packed. The loop ends
            ' once all rows except the last one have been filled.
            Do While RowCount < grdData.RowCount - 1
                If goLoops(UnitNum, loopcnt).Active Then
                    ' Each cell is compared with its new formatted value and written only when it
                    ' differs, which avoids needless cell updates on every refresh.
                    If grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "LpName").Value <> goLoops(UnitNum, loopcnt).LpName Then
                        grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "LpName").Value = goLoops(UnitNum, loopcnt).LpName
                    End If
                    If grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "PV").Value <> FormatDecimal(UnitNum, loopcnt, goLoops(UnitNum, loopcnt).CurrValue) Then
                        grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "PV").Value = FormatDecimal(UnitNum, loopcnt, goLoops(UnitNum, loopcnt).CurrValue)
                    End If
                    If grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "SP").Value <> FormatDecimal(UnitNum, loopcnt, goLoops(UnitNum, loopcnt).SetPoint) Then
                        grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "SP").Value = FormatDecimal(UnitNum, loopcnt, goLoops(UnitNum, loopcnt).SetPoint)
                    End If
                    If grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "OU").Value <> FormatDecimal(UnitNum, loopcnt, goLoops(UnitNum, loopcnt).OutPercent) Then
                        grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "OU").Value = FormatDecimal(UnitNum, loopcnt, goLoops(UnitNum, loopcnt).OutPercent)
                    End If
                    If grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "UN").Value <> goLoops(UnitNum, loopcnt).Units Then
                        grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "UN").Value = goLoops(UnitNum, loopcnt).Units
                    End If

                    If grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "MD").Value <> ControlModeToString(goLoops(UnitNum, loopcnt).ControlMode) Then
                        grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "MD").Value = ControlModeToString(goLoops(UnitNum, loopcnt).ControlMode)
                    End If
                    RowCount = RowCount + 1 'next row
                End If
                loopcnt = loopcnt + 1 'next loop
            Loop

            RowCount = grdData.RowCount - 1
            ' The trailing row is blanked in full only when its name cell holds text.
            If grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "LpName").Value <> "" Then
                grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "LpName").Value = ""
                grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "PV").Value = ""
                grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "SP").Value = ""
                grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "OU").Value = ""
                grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "UN").Value = ""
                grdData.Rows(RowCount).Cells("U" & CStr(UnitNum + 1) & "MD").Value = ""
            End If
            If grdData IsNot Nothing Then grdData.ResumeLayout()

        Catch ex As Exception
            ' Layout is resumed on failure too, so a single error does not leave the grid
            ' suspended.
            If grdData IsNot Nothing Then grdData.ResumeLayout()
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Maps a control mode to its grid label. Unknown modes produce an empty string.
    ''' </summary>
    Private Function ControlModeToString(ByVal Mode As ContMode) As String

        Select Case Mode
            Case ContMode.CM_AUTO
                Return "Auto"
            Case ContMode.CM_MANUAL
                Return "Manual"
            Case ContMode.CM_OFF
                Return "Off"
            Case ContMode.CM_ON
                Return "On"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Builds an input label from the module type and device index. Index 3 is the point where the
    ''' numbering offset changes. For B474, 0 gives AIN1 and 4 gives AIN4. For B485, 1 gives AIN9
    ''' and 5 gives AIN12. The B469 variants return pH for device 0 and DO for any other device.
    ''' </summary>
    Private Function InputDeviceToString(ByVal ModNum As Integer, ByVal DevNum As Integer) As String
        'Convert Enumeration Values to Descriptive Strings
        ' Create a readable relationship between the Device Number and 
        ' Its Mode of Operation.
        If ModNum = ModTypes.B474 Then
            If DevNum < 3 Then
                Return "AIN" & CStr(DevNum + 1)
            Else
                Return "AIN" & CStr(DevNum)
            End If
        ElseIf ModNum = ModTypes.B485 Then
            If DevNum < 3 Then
                Return "AIN" & CStr(DevNum + 8)
            Else
                Return "AIN" & CStr(DevNum + 7)
            End If
        ElseIf ModNum = ModTypes.B469 Then
            If DevNum = 0 Then
                Return "pH1"
            Else
                Return "DO1"
            End If

        ElseIf ModNum = ModTypes.B469_2 Then
            If DevNum = 0 Then
                Return "pH2"
            Else
                Return "DO2"
            End If
        Else
            Return "" 'Unknown Analog Module Input Type...
        End If

    End Function

    ''' <summary>
    ''' Uses the same numbering as the input labels, but with an AOUT prefix. Only B474 and B485
    ''' have outputs; any other module returns an empty string.
    ''' </summary>
    Private Function OutputDeviceToString(ByVal ModNum As Integer, ByVal DevNum As Integer) As String
        'Convert Enumeration Values to Descriptive Strings
        ' Create a readable relationship between the Device Number and 
        ' Its Mode of Operation.
        If ModNum = ModTypes.B474 Then
            If DevNum < 3 Then
                Return "AOUT" & CStr(DevNum + 1)
            Else
                Return "AOUT" & CStr(DevNum)
            End If
        ElseIf ModNum = ModTypes.B485 Then
            If DevNum < 3 Then
                Return "AOUT" & CStr(DevNum + 8)
            Else
                Return "AOUT" & CStr(DevNum + 7)
            End If
        Else
            Return "" 'Unknown Analog Module Output Type...
        End If

    End Function

    ''' <summary>
    ''' Runs once for each of the 8 controller slots. Slots holding no controller object are skipped
    ''' entirely.
    ''' </summary>
    Private Sub UpdateControllerStatus()
        '*
        '* PURPOSE:  This routine verifies that the controller is still able
        '*           to exchange data with the application.
        '*

        Dim CtrlId As Integer = 0
        Dim bStateChanged As Boolean = False

        Dim hdwmod As clsB310HdwModule
        Try
            ' The message is cleared first, so any text left at the end comes from this pass only.
            statMsg.Text = "" 'clear out the old message
            statMsg.ForeColor = Color.Black
            For CtrlId = 0 To 7
                bStateChanged = False
                If objController(CtrlId) IsNot Nothing Then

                    ' Only the grid of the selected tab is refreshed. The last character of the
                    ' tab name is taken as its unit number, so "TabPage2" refreshes unit 2.
                    Dim TabName As String = tabDispUnits.SelectedTab.Name
                    If IsNumeric(Strings.Right(TabName, 1)) Then
                        If CDbl(Strings.Right(TabName, 1)) = CtrlId Then
                            UpdateGrid(CtrlId)
                        End If
                    End If
                    If objController(CtrlId).Active Then
                        bHasHdw = True
                        '   */
                        '   * Verify that each I/O group is still communicating
                        '   */
                        If objController(CtrlId) IsNot Nothing Then

                            ' Hardware modules 2, 6, 7 and 8 are tracked in ModuleStatus slots 0
                            ' to 3. A slot is latched True when its module is active. It is reset
                            ' to False only when the whole controller is inactive.
                            hdwmod = objController(CtrlId).HdwModules(2)
                            If hdwmod IsNot Nothing Then
                                If hdwmod.Active And Not ModuleStatus(CtrlId, 0) Then
                                    bStateChanged = True
                                    ModuleStatus(CtrlId, 0) = True
                                End If
                            End If

                            hdwmod = objController(CtrlId).HdwModules(6)
                            If hdwmod IsNot Nothing Then
                                ' Module 6 alone controls the message on the selected unit's tab:
                                ' black and empty while it is active, red text when it is not.
                                If hdwmod.Active Then
                                    If ModuleStatus(CtrlId, 1) = False Then
                                        bStateChanged = True
                                        ModuleStatus(CtrlId, 1) = True
                                    End If
                                    If tabDispUnits.SelectedTab.Name = "TabPage" & CtrlId Then
                                        statMsg.Text = "" 'clear out the old message
                                        statMsg.ForeColor = Color.Black
                                    End If
                                Else
                                    If tabDispUnits.SelectedTab.Name = "TabPage" & CtrlId Then
                                        statMsg.ForeColor = Color.Red
                                        statMsg.Text = "Communications lost with Analog I/O module."
                                    End If
                                End If
                            End If

                            hdwmod = objController(CtrlId).HdwModules(7)
                            If hdwmod IsNot Nothing Then
                                If hdwmod.Active And Not ModuleStatus(CtrlId, 2) Then
                                    bStateChanged = True
                                    ModuleStatus(CtrlId, 2) = True
                                End If
                            End If

                            hdwmod = objController(CtrlId).HdwModules(8)
                            If hdwmod IsNot Nothing Then
                                If hdwmod.Active And Not ModuleStatus(CtrlId, 3) Then
                                    bStateChanged = True
                                    ModuleStatus(CtrlId, 3) = True
                                End If
                            End If
                        End If
                    Else
                        ' An inactive controller clears all four module flags. It also shows the
                        ' communication-loss message if its tab is selected.
                        For hdw As Integer = 0 To 3
                            ModuleStatus(CtrlId, hdw) = False
                        Next
                        If tabDispUnits.SelectedTab.Name = "TabPage" & CtrlId Then
                            statMsg.ForeColor = Color.Red
                            statMsg.Text = "Communications lost with Analog I/O module."
                        End If
                    End If
                    ' Both TMFC settings are zeroed on every pass for each controller that has an
                    ' object.
                    UnitIni(CtrlId).NumTMFCs = 0
                    UnitIni(CtrlId).TMFCRange = 0
                End If
            Next
            ' Forces the tab control to repaint. Load set this control to owner drawing.
            tabDispUnits.Refresh()
        Catch ex As Exception
            MsgBox("Error in UpdateController Status.  " & ex.ToString)
        End Try
    End Sub


End Class
End Namespace
