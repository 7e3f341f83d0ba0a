Imports System.IO
Imports System.Threading
Imports B310CTRL
Imports B310Sim
Imports Xunit

''' <summary>
''' The control library through its public members, against the device stand-in B310Sim hosted
''' in this process. Each test serves its own COM port number.
''' </summary>
Public Class B310CtrlTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp directory, because a new GUID goes
    ''' into the name. The simulated device reads raw counts from in.txt and writes pin outputs to
    ''' out.txt in that folder.
    ''' </summary>
    Private ReadOnly msDir As String = Path.Combine(Path.GetTempPath(), "b310test" & Guid.NewGuid().ToString("N"))
    Private ReadOnly msIn As String = Path.Combine(msDir, "in.txt")
    Private ReadOnly msOut As String = Path.Combine(msDir, "out.txt")
    ''' <summary>
    ''' These are held in fields rather than locals so that Dispose can stop them even when an
    ''' assertion fails partway through a test.
    ''' </summary>
    Private moSim As SimPort
    Private moBus As clsB310ControlBus

    Public Sub New()
        Directory.CreateDirectory(msDir)
    End Sub

    ''' <summary>
    ''' The bus is disposed before the simulator is stopped, so the bus never sees its device drop
    ''' out while the test is being torn down.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If moBus IsNot Nothing Then moBus.Dispose()
        If moSim IsNot Nothing Then moSim.Stop()
    End Sub

    Private Function StartSim(ByVal Port As Integer) As SimPort
        Dim sim As New SimPort(Port, msIn, msOut)
        sim.Start()
        Return sim
    End Function

    ''' <summary>
    ''' The simulator is started before the bus opens the port. The helper then waits up to 1 s for
    ''' controller 0 to report Active, and fails the test if it does not.
    ''' </summary>
    Private Function StartBus(ByVal Port As Integer) As clsB310ControlBus
        moSim = StartSim(Port)
        moBus = New clsB310ControlBus(Port, 38400)
        moBus.StartComm()
        Assert.True(WaitFor(Function() moBus.Controllers(0).Active, 1000))
        Return moBus
    End Function

    ''' <summary>
    ''' Polls every 20 ms until the condition holds or the time runs out. It checks once more after
    ''' the deadline, so a condition that becomes true right at the end still passes.
    ''' </summary>
    Private Shared Function WaitFor(ByVal Condition As Func(Of Boolean), ByVal Ms As Integer) As Boolean
        Dim sw = Diagnostics.Stopwatch.StartNew()
        Do
            If Condition() Then Return True
            Thread.Sleep(20)
        Loop While sw.ElapsedMilliseconds < Ms
        Return Condition()
    End Function

    Private Sub SetInput(ByVal Port As Integer, ByVal ModNum As Integer, ByVal Dev As Integer, ByVal Count As Integer)
        ' Overwrites the whole input file with one "COMport module device count" line. Any count
        ' set earlier for another device is replaced, not kept alongside.
        File.WriteAllText(msIn, "COM" & Port & " " & ModNum & " " & Dev & " " & Count & vbLf)
    End Sub

    ''' <summary>The output file's "type value period" for one pin, or "".</summary>
    Private Function Output(ByVal Port As Integer, ByVal ModNum As Integer, ByVal Pin As Integer) As String
        ' The key ends in a space so that pin 1 does not also match the line for pin 10. The text
        ' after the key, for example "4 10.4 0", is what the caller gets.
        Dim sKey As String = "COM" & Port & " " & ModNum & " " & Pin & " "
        If Not File.Exists(msOut) Then Return ""
        For Each sLine In File.ReadAllLines(msOut)
            If sLine.StartsWith(sKey) Then Return sLine.Substring(sKey.Length)
        Next
        Return ""
    End Function

    Private Function AnalogOut(ByVal Port As Integer, ByVal ModNum As Integer, ByVal Pin As Integer) As Single
        Dim f() As String = Output(Port, ModNum, Pin).Split(" "c)
        ' Field 1 is the value, so "4 10.4 0" gives 10.4. The invariant culture keeps the decimal
        ' point readable whatever the machine's locale is.
        Return Single.Parse(f(1), Globalization.CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub BusFollowsTheDeviceAndFreesItsPort()
        Dim bus = StartBus(11)
        Assert.Equal(11, bus.CommPort)
        Assert.Equal(16, bus.Controllers(0).HdwModules(1).ModID)
        Assert.Equal(113, bus.Controllers(0).HdwModules(7).ModID)
        Assert.Equal(2.0!, bus.Controllers(0).HdwModules(1).FWRev)
        Assert.False(bus.Controllers(1).Active)
        bus.Controllers(1).ControlTimerInterval = 20
        Thread.Sleep(200)
        ' Controller 1 never became active, so a short timer interval still yields no control
        ' passes.
        Assert.Equal(0L, bus.Controllers(1).ControlPassCount)
        Assert.Null(bus.Controllers(4))

        moSim.Stop()
        Assert.True(WaitFor(Function() Not bus.Controllers(0).Active, 2000))
        ' Once the device stops answering, the bus reports CommPort 0.
        Assert.Equal(0, bus.CommPort)

        moSim = StartSim(11)
        bus.StartComm()
        Assert.True(WaitFor(Function() bus.Controllers(0).Active, 1000))
        ' The second Dispose call must not throw. Opening port 11 again right afterwards shows
        ' that the first bus released it.
        bus.Dispose()
        bus.Dispose()
        moBus = New clsB310ControlBus(11, 38400)
        moBus.StartComm()
        Assert.True(WaitFor(Function() moBus.Controllers(0).Active, 1000))

        ' No simulator serves port 19, so controller 0 stays inactive and CommPort reads 0.
        Dim silent As New clsB310ControlBus(19, 38400)
        silent.StartComm()
        Thread.Sleep(300)
        Assert.False(silent.Controllers(0).Active)
        Assert.Equal(0, silent.CommPort)
        silent.Dispose()
    End Sub

    <Fact>
    Public Sub AutoLoopScalesItsInputAndDrivesItsOutput()
        Dim bus = StartBus(12)
        SetInput(12, 5, 0, 2000)
        Dim lp = bus.Controllers(0).Loops(0)
        lp.LoopType = clsB310Loop.LpType.LT_TEMP
        lp.SPHighLimit = 100
        lp.ZeroStandard = 10
        lp.CalSpanGain = 0.01!
        lp.PGain = 2
        lp.NormConst = 100
        lp.OutputAction = clsB310Loop.Action.AC_DIRECT
        lp.SetPoint = 50
        lp.ControlMode = clsB310Loop.ContMode.CM_AUTO
        Assert.True(lp.AssignInputDev(5, 0, clsB310Loop.InType.IT_ANALOG))
        Assert.True(lp.AssignOutputDevA(5, 0, clsB310Loop.OutType.OT_ANALOG_I))
        lp.Active = True

        ' PV 10 + 2000 * 0.01 = 30, error 20, P 2: 40 % = 4 + 0.16 * 40 mA.
        Assert.True(WaitFor(Function() Math.Abs(lp.CurrValue - 30) < 0.001 AndAlso Output(12, 5, 0) <> "", 3000), lp.CurrValue & " " & Output(12, 5, 0))
        ' Output is 4 + 0.16 * 40 = 10.4 mA for the 40 % result.
        Assert.True(WaitFor(Function() Math.Abs(AnalogOut(12, 5, 0) - 10.4!) < 0.01, 3000))
        ' Raw 3000 gives PV 10 + 30 = 40, error 10, times P 2 = 20 %, so the output is 4 + 0.16 *
        ' 20 = 7.2 mA.
        SetInput(12, 5, 0, 3000)
        Assert.True(WaitFor(Function() Math.Abs(AnalogOut(12, 5, 0) - 7.2!) < 0.01, 3000))
        Assert.Equal(40.0!, lp.CurrValue, 3)

        ' In manual mode the setpoint is taken as the output percentage: 25 % gives 4 + 0.16 * 25
        ' = 8 mA.
        lp.ControlMode = clsB310Loop.ContMode.CM_MANUAL
        lp.SetPoint = 25
        Assert.True(WaitFor(Function() Math.Abs(AnalogOut(12, 5, 0) - 8.0!) < 0.01, 3000))
        ' With the loop off, the output falls to the 0 % level of 4 mA.
        lp.ControlMode = clsB310Loop.ContMode.CM_OFF
        Assert.True(WaitFor(Function() Math.Abs(AnalogOut(12, 5, 0) - 4.0!) < 0.01, 3000))
    End Sub

    <Fact>
    Public Sub AssignmentRefusesOwnedDevicesAndFreesOldOnes()
        Dim bus = StartBus(13)
        Dim lp0 = bus.Controllers(0).Loops(0)
        Dim lp1 = bus.Controllers(0).Loops(1)
        Assert.True(lp0.AssignInputDev(5, 2, clsB310Loop.InType.IT_ANALOG))
        ' Input 2 of module 5 already belongs to lp0, so lp1 is refused. The same holds for the
        ' output device lp0 holds, even through lp1's B output.
        Assert.False(lp1.AssignInputDev(5, 2, clsB310Loop.InType.IT_ANALOG))
        Assert.True(lp0.AssignOutputDevA(5, 1, clsB310Loop.OutType.OT_ANALOG_V))
        Assert.False(lp1.AssignOutputDevB(5, 1, clsB310Loop.OutType.OT_ANALOG_V))
        ' Module number 255 and output device 8 are both refused here.
        Assert.False(lp1.AssignAuxOutDev(255, 1, clsB310Loop.OutType.OT_SPWM))
        Assert.False(lp1.AssignOutputDevA(5, 8, clsB310Loop.OutType.OT_ANALOG_V))

        ' Reassigning lp0 to new devices frees the old ones, which read LpAssgn -1 and can then be
        ' taken by lp1.
        Assert.True(lp0.AssignInputDev(5, 4, clsB310Loop.InType.IT_ANALOG))
        Assert.True(lp0.AssignOutputDevA(7, 1, clsB310Loop.OutType.OT_ANALOG_V))
        Dim module5 = bus.Controllers(0).HdwModules(5)
        Assert.Equal(-1, module5.GetInputDevices()(2).LpAssgn)
        Assert.Equal(0, module5.GetInputDevices()(4).LpAssgn)
        Assert.Equal(-1, module5.GetOutputDevices()(1).LpAssgn)
        Assert.True(lp1.AssignInputDev(5, 2, clsB310Loop.InType.IT_ANALOG))

        ' Releasing clears both the module's record and the loop's own fields: module -1 and type
        ' IT_NONE.
        lp0.ReleaseInputDevice()
        Assert.Equal(-1, module5.GetInputDevices()(4).LpAssgn)
        Assert.Equal(-1, lp0.InputModule)
        Assert.Equal(clsB310Loop.InType.IT_NONE, lp0.InputType)
    End Sub

    <Fact>
    Public Sub ZeroAndSpanCalibrateAgainstRawCounts()
        Dim bus = StartBus(14)
        SetInput(14, 5, 3, 1000)
        Dim lp = bus.Controllers(0).Loops(2)
        lp.LoopType = clsB310Loop.LpType.LT_TEMP
        lp.CalSpanGain = 1
        Assert.True(lp.AssignInputDev(5, 3, clsB310Loop.InType.IT_ANALOG))
        lp.Active = True
        Assert.True(WaitFor(Function() lp.RawInput = 1000, 3000))

        ' Before EnableCalibration is set, SetZero changes neither the offset nor the zero
        ' standard.
        lp.SetZero(5)
        Assert.Equal(0, lp.InputOffset)
        Assert.Equal(0.0!, lp.ZeroStandard)
        lp.EnableCalibration = True
        lp.SetZero(5)
        ' With calibration enabled, the current raw count of 1000 becomes the offset.
        Assert.Equal(1000, lp.InputOffset)
        SetInput(14, 5, 3, 3000)
        Assert.True(WaitFor(Function() lp.RawInput = 3000, 3000))
        ' The gain implied by the asserts is 0.05: (3000 - 1000) * 0.05 + 5 = 105.
        lp.SetSpan(105)
        Assert.Equal(0.05!, lp.CalSpanGain, 5)
        SetInput(14, 5, 3, 2000)
        ' Raw 2000 gives (2000 - 1000) * 0.05 + 5 = 55.
        Assert.True(WaitFor(Function() Math.Abs(lp.CurrValue - 55) < 0.001, 3000))
    End Sub

    <Fact>
    Public Sub GasDutyAlarmAndLightReachTheirPins()
        Dim bus = StartBus(15)
        Dim ctl = bus.Controllers(0)
        Dim lp = ctl.Loops(3)
        lp.LoopType = clsB310Loop.LpType.LT_GAS
        lp.PWMPeriod = 1000
        Assert.True(lp.AssignOutputDevA(3, 2, clsB310Loop.OutType.OT_SPWM))
        lp.ControlMode = clsB310Loop.ContMode.CM_MANUAL
        lp.SPHighLimit = 100
        lp.SetPoint = 30
        lp.Active = True
        ctl.AudibleAlarm = True
        ctl.BF415VesselLight(2) = True
        ctl.BF415VesselLight(1) = True
        ' A manual setpoint of 30 out of a 100 limit on a 1000 PWM period gives an on-time of 300.
        Assert.True(WaitFor(Function() Output(15, 3, 2) = "2 300 1000", 3000))
        ' Pin 0 of module 3 is expected at zero duty, while pin 2 carries the loop.
        Assert.Equal("2 0 1000", Output(15, 3, 0))
        ' These pins are expected to reflect the audible alarm and the two vessel lights set
        ' above.
        Assert.Equal("2 500 2000", Output(15, 0, 9))
        Assert.Equal("2 1000 1000", Output(15, 0, 8))
        Assert.Equal("2 1000 1000", Output(15, 4, 4))
    End Sub

    <Fact>
    Public Sub ConfigBlocksRoundTripThroughTheDevice()
        Dim bus = StartBus(16)
        Dim ctl = bus.Controllers(0)
        Dim data() As Byte = {1, 2, 250, 0}
        ' Block 62 is written and read back byte for byte.
        Assert.True(ctl.WriteConfigBlock(62, data))
        Assert.Equal(data, ctl.ReadConfigBlock(62))
        ' Block 0 is expected to read back as an empty array, block 63 is refused for writing, and
        ' block -1 reads as Nothing.
        Assert.Equal(New Byte() {}, ctl.ReadConfigBlock(0))
        Assert.False(ctl.WriteConfigBlock(63, data))
        Assert.Null(ctl.ReadConfigBlock(-1))
        ' Controller 1 is not active, so its write fails.
        Assert.False(bus.Controllers(1).WriteConfigBlock(0, data))
    End Sub

    <Fact>
    Public Sub EventLoggerFiltersAndNeverThrows()
        Dim sFile As String = Path.Combine(msDir, "events.log")
        Dim log As New clsQUAVOVEXEventLogger(sFile, "test")
        log.FilterLevel = clsQUAVOVEXEventLogger.LogType.INFO
        Dim threads As New List(Of Thread)
        ' Four threads each make 25 rounds of three calls, 300 calls in all, to check that
        ' concurrent writes to one file all land.
        For t = 0 To 3
            Dim th As New Thread(Sub()
                                     For i = 1 To 25
                                         log.LogEvent(clsQUAVOVEXEventLogger.LogType.Status, clsQUAVOVEXEventLogger.LogTargets.FILE, "info")
                                         log.LogEvent(clsQUAVOVEXEventLogger.LogType.DbgMsg, clsQUAVOVEXEventLogger.LogTargets.DebugWnd, "debug")
                                         log.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, "error")
                                     Next
                                 End Sub)
            threads.Add(th)
            th.Start()
        Next
        For Each th In threads
            th.Join()
        Next
        Dim lines = File.ReadAllLines(sFile)
        ' At filter level INFO the debug entries are dropped: 100 "info" lines plus 100 "error"
        ' lines make 200. The error entries reach the file even though their target is EventLog.
        Assert.Equal(200, lines.Length)
        Assert.Equal(100, lines.Count(Function(l) l.EndsWith(vbTab & "error")))
        Assert.DoesNotContain(lines, Function(l) l.EndsWith("debug"))

        Dim bad As New clsQUAVOVEXEventLogger(Path.Combine(msDir, "missing", "x.log"), "bad")
        ' The folder does not exist, and the test passes only if LogEvent returns without
        ' throwing.
        bad.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, "lost")
    End Sub

End Class
