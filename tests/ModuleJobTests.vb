Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports B310CTRL
Imports B310Sim
Imports MultiLoopController
Imports MultiLoopController.RalmeVo
Imports Xunit

''' <summary>
''' The IO module jobs through what the Configuration menu's routines call: the Add/Edit dialog's
''' port scan, the unit's settings file, and the rebinding of a unit's loops to a new bus.
''' </summary>
Public Class ModuleJobTests
    Inherits ProgramFolder

    Private ReadOnly moSims As New List(Of SimPort)

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        For Each sim In moSims
            sim.Stop()
        Next
    End Sub

    Private Sub Serve(ByVal Port As Integer)
        Dim sim As New SimPort(Port, Path.Combine(msDir, "in.txt"), Path.Combine(msDir, "out.txt"))
        sim.Start()
        moSims.Add(sim)
    End Sub

    <Fact>
    Public Sub AddDialogListsTheFreePortsWhereADeviceAnswers()
        Serve(2)
        Serve(4)
        Dim frmAdd As New frmAddModule
        frmAdd.PortNames = New String() {"COM4", "none", "none", "none", "none", "none", "none", "none"}
        frmAdd.Mode = "Add"
        ' The dialog scans when it is first shown, as ShowDialog does.
        GetType(System.Windows.Forms.Form).GetMethod("OnShown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmAdd, New Object() {EventArgs.Empty})
        Assert.Equal(New Object() {"COM2"}, frmAdd.cmbPort.Items.Cast(Of Object)().ToArray())
        ' Coming back to the dialog, as after its own message box, keeps the list and the choice.
        frmAdd.cmbPort.SelectedIndex = 0
        GetType(System.Windows.Forms.Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmAdd, New Object() {EventArgs.Empty})
        Assert.Equal("COM2", frmAdd.cmbPort.SelectedItem)
        frmAdd.Dispose()
    End Sub

    <Fact>
    Public Sub AddedUnitGetsItsSettingsFileAndKeepsItsName()
        File.Delete(AppPath & "Active\CONTROL1.CFG")
        FillUnitIni(1)
        SaveControlIniValue(1, "UnitName", "Bench B")
        UnitIni(1).UnitName = ""
        FillUnitIni(1)
        Assert.Equal("Bench B", UnitIni(1).UnitName)
        Assert.Equal(0, UnitIni(1).UnitType)
    End Sub

    <Fact>
    Public Sub MovedUnitRebindsItsLoopsToTheNewBus()
        Serve(6)
        FillUnitIni(0)
        EditSection(AppPath & "Active\CONTROL0.CFG", "[04]", "Loopname", "Pump", "Active", "1", "LoopType", "10",
                    "ControlMode", "2", "Setpoint", "50", "OutputModuleA", "5", "OutputADevice", "0", "OutputTypeA", "3")
        StartUnit0(7)
        bHasHdw = True
        moBus.Dispose()
        moBus = New clsB310ControlBus(6, 38400)
        moBus.StartComm()
        objController(0) = moBus.Controllers(0)
        For i = 0 To 31
            goLoops(0, i) = objController(0).Loops(i)
            goLoops(0, i).LpName = "None"
            SendFileDBtoDLL(0, i)
        Next
        Assert.Equal("Pump", goLoops(0, 4).LpName)
        Assert.Equal(4, objController(0).HdwModules(5).GetOutputDevices()(0).LpAssgn)
        ' 50 % of 0-5 V.
        Dim sOut As String = Path.Combine(msDir, "out.txt")
        For i = 1 To 150
            If File.Exists(sOut) AndAlso File.ReadAllText(sOut).Contains("COM6 5 0 3 2.5 0") Then Exit For
            Thread.Sleep(20)
        Next
        Assert.Contains("COM6 5 0 3 2.5 0", File.ReadAllText(sOut))
    End Sub

End Class
