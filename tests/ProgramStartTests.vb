Imports System.IO
Imports System.Threading
Imports B310CTRL
Imports MultiLoopController.RalmeVo
Imports Xunit

''' <summary>
''' A folder laid out like the program's own (Locked\ data files, Active\ settings) that the
''' program's globals point at, for the tests that run the program's modules.
''' </summary>
Public MustInherit Class ProgramFolder
    Implements IDisposable

    Protected ReadOnly msDir As String = Path.Combine(Path.GetTempPath(), "mlctest" & Guid.NewGuid().ToString("N"))
    Protected moBus As clsB310ControlBus

    Public Sub New()
        Dim sBin As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Path.Combine(msDir, "Active"))
        Directory.CreateDirectory(Path.Combine(msDir, "Locked"))
        For Each sFile In Directory.GetFiles(Path.Combine(sBin, "Locked"))
            File.Copy(sFile, Path.Combine(msDir, "Locked", Path.GetFileName(sFile)))
        Next
        AppPath = msDir & "\"
        READDRIVE = AppPath
        WRITEDRIVE = AppPath
        gsDefFile = AppPath & "Locked\EmptyCONTROL.DEF"
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If moBus IsNot Nothing Then moBus.Dispose()
        Directory.Delete(msDir, True)
    End Sub

    ''' <summary>Unit 0 on a bus of the given port, its loops in goLoops and loaded from its file, as
    ''' frmMain.New joins them.</summary>
    Protected Sub StartUnit0(ByVal Port As Integer)
        FillUnitIni(0)
        moBus = New clsB310ControlBus(Port, 38400)
        moBus.StartComm()
        objControlBus(0) = moBus
        objController(0) = moBus.Controllers(0)
        For i = 0 To 31
            goLoops(0, i) = objController(0).Loops(i)
        Next
        For i = 0 To 31
            SendFileDBtoDLL(0, i)
        Next
    End Sub

    ''' <summary>Sets keys of one section of a CRLF settings file, as a person editing it would.</summary>
    Public Shared Sub EditSection(ByVal sFile As String, ByVal sSection As String, ByVal ParamArray KeysValues() As String)
        Dim lines As List(Of String) = File.ReadAllText(sFile).Split(New String() {vbCrLf}, StringSplitOptions.None).ToList()
        Dim iStart As Integer = lines.IndexOf(sSection)
        For k = 0 To KeysValues.Length - 1 Step 2
            Dim i As Integer = iStart + 1
            Do Until lines(i).StartsWith(KeysValues(k) & "=")
                i += 1
            Loop
            lines(i) = KeysValues(k) & "=" & KeysValues(k + 1)
        Next
        File.WriteAllText(sFile, String.Join(vbCrLf, lines))
    End Sub

End Class

''' <summary>
''' The program's start path: the main settings, the unit file and its loops, read the way
''' frmMain.New reads them.
''' </summary>
Public Class ProgramStartTests
    Inherits ProgramFolder

    <Fact>
    Public Sub StartReadsSettingsUnitFileAndLoops()
        File.Copy(AppPath & "Locked\NBSCTL.DEF", AppPath & "Active\NBSCTL.CFG")
        EditSection(AppPath & "Active\NBSCTL.CFG", "[NBSMAIN]", "Language", "German")
        FillMainIni()
        Assert.Equal("German", MainIni.Language)

        FillUnitIni(0)
        Dim sCfg As String = AppPath & "Active\CONTROL0.CFG"
        Assert.True(File.Exists(sCfg))
        EditSection(sCfg, "[CONTROLLER]", "UnitName", "Bench", "GasMixCycleTime", "45", "TMFC2CalGain", "2.5")
        EditSection(sCfg, "[02]", "Loopname", "Temp", "Active", "1", "LoopType", "0", "Setpoint", "37",
                    "InputModule", "5", "InputDevice", "1", "InputType", "7",
                    "OutputModuleA", "5", "OutputADevice", "2", "OutputTypeA", "4", "Units", "degC")
        ' A blank line between sections of the template does not end it.
        File.WriteAllText(gsDefFile, File.ReadAllText(gsDefFile).Replace(vbCrLf & "[01]", vbCrLf & vbCrLf & "[01]"))
        ValidateConfigFile(0)
        Assert.Contains("Loopname=Temp", File.ReadAllText(sCfg))
        StartUnit0(29)
        Assert.Equal("Bench", UnitIni(0).UnitName)
        Assert.Equal(45, UnitIni(0).GasMixCycleTime)
        Assert.Equal(2.5!, UnitIni(0).TMFCCalGain(2))
        Dim lp = goLoops(0, 2)
        Assert.Equal("Temp", lp.LpName)
        Assert.True(lp.Active)
        Assert.Equal(clsB310Loop.LpType.LT_TEMP, lp.LoopType)
        Assert.Equal(37.0!, lp.SetPoint)
        Assert.Equal("degC", lp.Units)
        Assert.Equal(5, lp.InputModule)
        Assert.Equal(1, lp.InputDevice)
        Assert.Equal(clsB310Loop.OutType.OT_ANALOG_I, lp.OutputTypeA)
        Assert.Equal(2, lp.OutputADevice)
        Assert.Equal(2, objController(0).HdwModules(5).GetOutputDevices()(2).LpAssgn)
    End Sub

    <Fact>
    Public Sub GetStringFindsEveryKeyOfASection()
        Dim sText As String = "Loopname=Temp" & vbCrLf & "Setpoint=37" & vbCrLf & "SetpointHighLimit=90" & vbCrLf & "Units=" & vbCrLf
        Assert.Equal("Temp", GetString(sText, "Loopname"))
        Assert.Equal("37", GetString(sText, "Setpoint"))
        Assert.Equal("90", GetString(sText, "SetpointHighLimit"))
        Assert.Equal("", GetString(sText, "Units"))
        Assert.Equal("No match", GetString(sText, "Active"))
        Assert.Equal("No match", GetString("A=1" & vbCrLf & "B=2", "C"))
    End Sub

    ''' <summary>The splash as frmMain.New shows it; under Xvfb without a window manager no form is
    ''' ever activated.</summary>
    <Fact>
    Public Sub SplashHidesAfterItsCountdownWithoutBeingActivated()
        Dim splash As New MultiLoopController.frmSplash
        splash.Show()
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do While splash.Visible AndAlso sw.ElapsedMilliseconds < 10000
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(50)
        Loop
        Assert.False(splash.Visible)
        splash.Dispose()
    End Sub

End Class
