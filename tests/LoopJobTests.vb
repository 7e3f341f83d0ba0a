Imports System.IO
Imports System.Threading
Imports B310CTRL
Imports B310Sim
Imports MultiLoopController.RalmeVo
Imports Xunit

''' <summary>
''' The loop jobs through the module routines that frmAddLoop, frmGauge and frmCalib call, on unit 0
''' served by B310Sim (COM21), with the hardware present as the timer reports it.
''' </summary>
Public Class LoopJobTests
    Inherits ProgramFolder

    ''' <summary>
    ''' Serves COM21, the port that StartUnit0 opens in the constructor.
    ''' </summary>
    Private ReadOnly moSim As SimPort

    Public Sub New()
        ' The base constructor has already pointed the program's globals at msDir. The simulator
        ' is started before the unit so the controller can become active during construction.
        moSim = New SimPort(21, Path.Combine(msDir, "in.txt"), Path.Combine(msDir, "out.txt"))
        moSim.Start()
        StartUnit0(21)
        Assert.True(WaitFor(Function() objController(0).Active))
        ' Set after the controller is active, so the routines under test take their hardware path.
        bHasHdw = True
    End Sub

    Public Overrides Sub Dispose()
        ' The base Dispose disposes the bus and deletes the folder before the simulator stops.
        MyBase.Dispose()
        moSim.Stop()
    End Sub

    Private Shared Function WaitFor(ByVal Condition As Func(Of Boolean)) As Boolean
        ' Up to 200 polls of 20 ms, about 4 s, plus a final check.
        For i = 1 To 200
            If Condition() Then Return True
            Thread.Sleep(20)
        Next
        Return Condition()
    End Function

    Private Sub SetRawInput(ByVal Count As Integer)
        ' Writes the raw count of input 2 on module 5, then waits until loop 3 of unit 0 reports
        ' it. This confirms the count went through the bus before the test goes on.
        File.WriteAllText(Path.Combine(msDir, "in.txt"), "COM21 5 2 " & Count & vbLf)
        Assert.True(WaitFor(Function() goLoops(0, 3).RawInput = Count))
    End Sub

    Private Function OutputPin(ByVal ModNum As Integer, ByVal Pin As Integer) As String
        Dim sFile As String = Path.Combine(msDir, "out.txt")
        If Not File.Exists(sFile) Then Return ""
        ' Returns the whole line, or Nothing when no line matches, rather than the "" returned for
        ' a missing file.
        Return File.ReadAllLines(sFile).FirstOrDefault(Function(l) l.StartsWith("COM21 " & ModNum & " " & Pin & " "))
    End Function

    ''' <summary>What frmAddLoop's Add Loop does for an analog loop on input 3 and output 2 of module 5.</summary>
    Private Sub AddAnalogLoop()
        ChangeLoopName(0, 3, "Flow", False)
        ChangeLoopType(0, 3, clsB310Loop.LpType.LT_ANALOG, False)
        ChangeLoopOutputAssignment(0, 3, 0, 5, 1, clsB310Loop.OutType.OT_ANALOG_I, False)
        ChangeLoopInputAssignment(0, 3, 5, 2, clsB310Loop.InType.IT_ANALOG, False)
        ChangeLoopUnits(0, 3, "L/min")
        ChangeLoopActive(0, 3, 1, True)
    End Sub

    <Fact>
    Public Sub AddedLoopControlsAndIsThereAfterARestart()
        AddAnalogLoop()
        ChangeControlMode(0, 3, clsB310Loop.ContMode.CM_MANUAL)
        ChangeSetPoint(0, 3, 25)
        ' 25 % of 4-20 mA is 8 mA.
        Assert.True(WaitFor(Function() OutputPin(5, 1) = "COM21 5 1 4 8 0"), OutputPin(5, 1))

        ' Disposing the bus and starting unit 0 again reloads every loop from the unit's file, so
        ' the asserts below show what was saved.
        moBus.Dispose()
        StartUnit0(21)
        Dim lp = goLoops(0, 3)
        Assert.Equal("Flow", lp.LpName)
        Assert.True(lp.Active)
        Assert.Equal(clsB310Loop.LpType.LT_ANALOG, lp.LoopType)
        Assert.Equal("L/min", lp.Units)
        Assert.Equal(25.0!, lp.SetPoint)
        Assert.Equal(clsB310Loop.ContMode.CM_MANUAL, lp.ControlMode)
        Assert.Equal(2, lp.InputDevice)
        Assert.Equal(clsB310Loop.OutType.OT_ANALOG_I, lp.OutputTypeA)
        ' After the reload, output device 1 of module 5 is recorded as held by loop 3.
        Assert.Equal(3, objController(0).HdwModules(5).GetOutputDevices()(1).LpAssgn)
    End Sub

    <Fact>
    Public Sub GaugeChangesReachTheLoopAndTheFile()
        AddAnalogLoop()
        ChangeSetHighLimit(0, 3, 50)
        ChangeSetLowLimit(0, 3, 10)
        ' The setpoint of 70 is clamped to the high limit of 50 set just before it.
        ChangeSetPoint(0, 3, 70)
        ChangePGain(0, 3, 2.5)
        ChangeIGain(0, 3, 0.5)
        ChangeControlMode(0, 3, clsB310Loop.ContMode.CM_AUTO)
        Dim lp = goLoops(0, 3)
        Assert.Equal(50.0!, lp.SetPoint)
        Assert.Equal(2.5!, lp.PGain)
        Assert.Equal(0.5!, lp.IGain)
        Assert.Equal(clsB310Loop.ContMode.CM_AUTO, lp.ControlMode)
        Assert.Equal("50", GetDBValue(0, 3, "Setpoint"))
        Assert.Equal("50", GetDBValue(0, 3, "SetpointHighLimit"))
        Assert.Equal("10", GetDBValue(0, 3, "SetpointLowLimit"))
        Assert.Equal("2.5", GetDBValue(0, 3, "PGain"))
        ' CM_AUTO is stored in the file as "1".
        Assert.Equal("1", GetDBValue(0, 3, "ControlMode"))
        ' A setpoint of 5 is raised to the low limit of 10.
        ChangeSetPoint(0, 3, 5)
        Assert.Equal(10.0!, lp.SetPoint)
        ' Without hardware the setpoint asked for is what the file keeps.
        bHasHdw = False
        ChangeSetPoint(0, 3, 30)
        Assert.Equal("30", GetDBValue(0, 3, "Setpoint"))
    End Sub

    <Fact>
    Public Sub CalibrationFollowsTheRawCountsAndIsSaved()
        AddAnalogLoop()
        ' The loop is switched to LT_TEMP before calibrating.
        ChangeLoopType(0, 3, clsB310Loop.LpType.LT_TEMP, False)
        ChangeLpEnableCalibration(0, 3, 1)
        SetRawInput(1000)
        ' Zero is taken at raw 1000 with a standard of 0, which makes 1000 the offset.
        ChangeZeroCalib(0, 3, 0)
        SetRawInput(3000)
        ' Span at raw 3000 for 100 gives a gain of 100 / (3000 - 1000) = 0.05. Raw 2000 then reads
        ' (2000 - 1000) * 0.05 = 50.
        ChangeSpanCalib(0, 3, 100)
        SetRawInput(2000)
        Assert.True(WaitFor(Function() Math.Abs(goLoops(0, 3).CurrValue - 50) < 0.001), CStr(goLoops(0, 3).CurrValue))
        Assert.Equal("1000", GetDBValue(0, 3, "InputOffset"))
        Assert.Equal(0.05, CDbl(GetDBValue(0, 3, "CalSpanGain")), 5)
        ' Without hardware a span calibration leaves the stored one alone.
        bHasHdw = False
        ChangeSpanCalib(0, 3, 100)
        Assert.Equal("1000", GetDBValue(0, 3, "InputOffset"))
    End Sub

    <Fact>
    Public Sub RemovedLoopLeavesTheTableAndFreesItsDevices()
        AddAnalogLoop()
        RemoveLoop(0, 3, True)
        Dim lp = goLoops(0, 3)
        Assert.False(lp.Active)
        Assert.Equal("None", lp.LpName)
        Assert.Equal(-1, objController(0).HdwModules(5).GetInputDevices()(2).LpAssgn)
        Assert.Equal(-1, objController(0).HdwModules(5).GetOutputDevices()(1).LpAssgn)
        Assert.Equal("0", GetDBValue(0, 3, "Active"))
        Assert.Equal("-1", GetDBValue(0, 3, "LoopType"))
    End Sub

    <Fact>
    Public Sub AlarmStatesFollowTheLimitsAndClear()
        AddAnalogLoop()
        ChangeLoopType(0, 3, clsB310Loop.LpType.LT_TEMP, False)
        ChangeSetPoint(0, 3, 30)
        ChangeAlarmABSHighLimit(0, 3, 35)
        ChangeAlarmABSLowLimit(0, 3, 10)
        ChangeAlarmABSEnable(0, 3, 1)
        ChangeAlarmABSAudible(0, 3, 1)
        ChangeAlarmDEVHighLimit(0, 3, 5)
        ChangeAlarmDEVLowLimit(0, 3, 5)
        ChangeAlarmDEVEnable(0, 3, 1)
        Const ALARM As Integer = AlmConstants.AlarmStates.chAlarm

        ' The value 40 is above the absolute high limit of 35, and 40 - 30 = 10 exceeds the
        ' deviation high of 5, so both high alarms are expected.
        SetRawInput(40)
        Assert.True(WaitFor(Function() goLoops(0, 3).CurrValue = 40))
        EvaluateAlarms()
        Assert.Equal(ALARM, gAlmActive(0, 3).ABHiState)
        Assert.Equal(ALARM, gAlmActive(0, 3).DvHiState)
        Assert.Equal(0, gAlmActive(0, 3).ABLoState + gAlmActive(0, 3).DvLoState + gAlmActive(0, 3).CommState)
        ' The audible flag follows because ChangeAlarmABSAudible was enabled above.
        Assert.True(gAlmActive(0, 3).AudAlarm)
        ' An acknowledged alarm keeps its state while the condition lasts.
        gAlmActive(0, 3).ABHiState = 48
        EvaluateAlarms()
        Assert.Equal(48, gAlmActive(0, 3).ABHiState)

        ' The value 5 is below the absolute low of 10, and 30 - 5 = 25 exceeds the deviation low
        ' of 5. Both high states clear.
        SetRawInput(5)
        Assert.True(WaitFor(Function() goLoops(0, 3).CurrValue = 5))
        EvaluateAlarms()
        Assert.Equal(0, gAlmActive(0, 3).ABHiState + gAlmActive(0, 3).DvHiState)
        Assert.Equal(ALARM, gAlmActive(0, 3).ABLoState)
        Assert.Equal(ALARM, gAlmActive(0, 3).DvLoState)

        ' At the setpoint of 30, every limit is met, so the low states and the audible flag clear.
        SetRawInput(30)
        Assert.True(WaitFor(Function() goLoops(0, 3).CurrValue = 30))
        EvaluateAlarms()
        Assert.Equal(0, gAlmActive(0, 3).ABLoState + gAlmActive(0, 3).DvLoState)
        Assert.False(gAlmActive(0, 3).AudAlarm)

        ' Losing the device sets the comm alarm for active loop 3. Loop 4 was never made active,
        ' so it stays clear.
        moSim.Stop()
        Assert.True(WaitFor(Function() Not objController(0).Active))
        EvaluateAlarms()
        Assert.Equal(ALARM, gAlmActive(0, 3).CommState)
        Assert.Equal(0, gAlmActive(0, 4).CommState)
    End Sub

    <Fact>
    Public Sub RemoteItemsReadTheLoopAndWriteOnlyItsSetpoint()
        AddAnalogLoop()
        ChangeControlMode(0, 3, clsB310Loop.ContMode.CM_MANUAL)
        ChangeSetPoint(0, 3, 25)
        Dim devIF As New MultiLoopController.clsGenericOPCInterface
        ' Handles as AddLoopOPCItems makes them: item type * 256 + loop * 8 + unit.
        Const LOOP3 As Integer = 3 * 8
        ' Offset 256 reads the loop's current value and 512 its setpoint.
        Assert.Equal(CDbl(goLoops(0, 3).CurrValue), devIF.ReadValue(256 + LOOP3))
        Assert.Equal(25.0, devIF.ReadValue(512 + LOOP3))
        ' Item 768 is polled because it reaches 25 only after the controller has run.
        Assert.True(WaitFor(Function() CDbl(devIF.ReadValue(768 + LOOP3)) = 25.0))
        Assert.Equal("Manual", devIF.ReadValue(1024 + LOOP3))
        Assert.Equal("L/min", devIF.ReadValue(1280 + LOOP3))
        ' An active loop on an active controller reports quality 192.
        Assert.Equal(192S, devIF.GetQuality(512 + LOOP3))

        ' A write to the setpoint item reaches both the loop and the unit's file.
        Assert.True(devIF.WriteValue(512 + LOOP3, 40.0))
        Assert.Equal(40.0!, goLoops(0, 3).SetPoint)
        Assert.Equal("40", GetDBValue(0, 3, "Setpoint"))
        ' A write to the 256 item is refused.
        Assert.False(devIF.WriteValue(256 + LOOP3, 5.0))
        ' Loop 4 is inactive and reads 0.
        Assert.Equal(0.0, devIF.ReadValue(256 + 4 * 8))
        ChangeLoopActive(0, 3, 0, True)
        ' Deactivating the loop drops its quality to 0, and reactivating it restores the loop for
        ' the comm-loss check.
        Assert.Equal(0S, devIF.GetQuality(512 + LOOP3))
        ChangeLoopActive(0, 3, 1, True)

        moSim.Stop()
        Assert.True(WaitFor(Function() Not objController(0).Active))
        Assert.Equal(0S, devIF.GetQuality(512 + LOOP3))
    End Sub

End Class
