' Handles left clicks on the grids for units 5 to 7 and right clicks on the grids for units 4 to
' 7, and adds, removes or edits analog IO modules in eight unit slots. A left click opens either a
' gauge dialog for a named loop or an add-loop dialog for the lowest unused loop. Timer1 is paused
' while the modal dialog is up, and the grid is refreshed afterwards. A right click stores the
' clicked row and unit in form fields and shows the popup menu. The module routines hold
' CfgBusyFlag for their whole run, keep each slot's comm port in the local-machine registry, move
' tab pages between the hidden tabUnits and the shown tabDispUnits, and rebuild a unit's control
' bus, waiting about one second for its first controller to become active.
Option Strict Off
Option Explicit On
Namespace RalmeVo
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Left click on unit 5's grid, one-based grdData6. A row with a loop name opens the gauge
    ''' dialog for that loop, and an empty name opens the add-loop dialog. Either way UpdateGrid(5)
    ''' rebuilds the grid afterwards.
    ''' </summary>
    Private Sub grdData6_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdData6.CellClick
        Try
            Dim RowNum As Integer
            Dim LpName As String
            Dim LpIdx As Integer
            Dim frmSing As MultiLoopController.frmGauge
            Dim frmAdd As MultiLoopController.frmAddLoop
            RowNum = e.RowIndex
            ' Header clicks give RowIndex -1 and are ignored, as is any index past the last row.
            If RowNum < 0 Or RowNum >= grdData6.Rows.Count Then Exit Sub
            ' CStr of an empty cell gives Nothing, which VB's <> treats as equal to "", so blank
            ' and empty cells both take the add branch.
            LpName = CStr(grdData6.Rows(RowNum).Cells("U6LpName").Value)
            If LpName <> "" Then
                LpIdx = GetLpIndexFromName(LpName, 5)
                ' An index below zero, or at or past TRACES_PER_UNIT, means the name gave no
                ' usable loop, so no dialog opens.
                If LpIdx < 0 Or LpIdx > TRACES_PER_UNIT - 1 Then Exit Sub
                frmSing = New MultiLoopController.frmGauge 'instantiates the next form
                frmSing.UnitNum = 5
                frmSing.LpIndex = LpIdx
                frmSing.lblLoopName.Text = LpName
                ' A Windows Forms timer still ticks while a modal dialog runs, so Timer1 is
                ' stopped here and restarted once ShowDialog returns.
                Timer1.Enabled = False
                frmSing.ShowDialog()
                Timer1.Enabled = True
            Else
                ' The new loop takes the index GetLowestUnusedLoop returns for unit 5. An
                ' out-of-range result exits before any dialog or timer change.
                LpIdx = GetLowestUnusedLoop(5)
                If LpIdx < 0 Or LpIdx > TRACES_PER_UNIT - 1 Then Exit Sub
                frmAdd = New frmAddLoop
                frmAdd.UnitNum = 5
                frmAdd.LoopNum = LpIdx
                Timer1.Enabled = False
                frmAdd.ShowDialog()
                ' OPC items are added for the loop once the dialog closes, whichever button closed
                ' it.
                AddLoopOPCItems(5, LpIdx) 'add to OPC database
                Timer1.Enabled = True
            End If
            UpdateGrid(5)
        Catch ex As Exception
            ' The full exception text is shown, and the timer is re-enabled because the throw may
            ' come after it was stopped.
            MsgBox(ex.ToString)
            Timer1.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the unit 5 handler, here for grdData7 and unit 6, reading the U7LpName column.
    ''' </summary>
    Private Sub grdData7_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdData7.CellClick
        Try
            Dim RowNum As Integer
            Dim LpName As String
            Dim LpIdx As Integer
            Dim frmSing As MultiLoopController.frmGauge
            Dim frmAdd As MultiLoopController.frmAddLoop
            RowNum = e.RowIndex
            If RowNum < 0 Or RowNum >= grdData7.Rows.Count Then Exit Sub
            LpName = CStr(grdData7.Rows(RowNum).Cells("U7LpName").Value)
            If LpName <> "" Then
                LpIdx = GetLpIndexFromName(LpName, 6)
                If LpIdx < 0 Or LpIdx > TRACES_PER_UNIT - 1 Then Exit Sub
                frmSing = New MultiLoopController.frmGauge 'instantiates the next form
                frmSing.UnitNum = 6
                frmSing.LpIndex = LpIdx
                frmSing.lblLoopName.Text = LpName
                Timer1.Enabled = False
                frmSing.ShowDialog()
                Timer1.Enabled = True
            Else
                LpIdx = GetLowestUnusedLoop(6)
                If LpIdx < 0 Or LpIdx > TRACES_PER_UNIT - 1 Then Exit Sub
                frmAdd = New frmAddLoop
                frmAdd.UnitNum = 6
                frmAdd.LoopNum = LpIdx
                Timer1.Enabled = False
                frmAdd.ShowDialog()
                AddLoopOPCItems(6, LpIdx) 'add to OPC database
                Timer1.Enabled = True
            End If
            UpdateGrid(6)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Timer1.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Same flow for grdData8 and unit 7, reading the U8LpName column.
    ''' </summary>
    Private Sub grdData8_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdData8.CellClick
        Try
            Dim RowNum As Integer
            Dim LpName As String
            Dim LpIdx As Integer
            Dim frmSing As MultiLoopController.frmGauge
            Dim frmAdd As MultiLoopController.frmAddLoop
            RowNum = e.RowIndex
            If RowNum < 0 Or RowNum >= grdData8.Rows.Count Then Exit Sub
            LpName = CStr(grdData8.Rows(RowNum).Cells("U8LpName").Value)
            If LpName <> "" Then
                LpIdx = GetLpIndexFromName(LpName, 7)
                If LpIdx < 0 Or LpIdx > TRACES_PER_UNIT - 1 Then Exit Sub
                frmSing = New MultiLoopController.frmGauge 'instantiates the next form
                frmSing.UnitNum = 7
                frmSing.LpIndex = LpIdx
                frmSing.lblLoopName.Text = LpName
                Timer1.Enabled = False
                frmSing.ShowDialog()
                Timer1.Enabled = True
            Else
                LpIdx = GetLowestUnusedLoop(7)
                If LpIdx < 0 Or LpIdx > TRACES_PER_UNIT - 1 Then Exit Sub
                frmAdd = New frmAddLoop
                frmAdd.UnitNum = 7
                frmAdd.LoopNum = LpIdx
                Timer1.Enabled = False
                frmAdd.ShowDialog()
                AddLoopOPCItems(7, LpIdx) 'add to OPC database
                Timer1.Enabled = True
            End If
            UpdateGrid(7)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Timer1.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Right-click menu for unit 4. The grid lists only active loops, so the clicked row's loop is
    ''' found by its name.
    ''' </summary>
    Private Sub grdData5_CellMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdData5.CellMouseUp
        ' Only a right-button release opens the menu; other buttons do nothing here.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' RowIndex must be non-negative and below RowCount - 1, so header clicks and the
            ' grid's last row are excluded.
            If e.RowIndex < grdData5.RowCount - 1 And e.RowIndex >= 0 Then
                ' ClickLpNum holds the grid row, not the loop index. Both it and ClickUnitNum stay
                ' in form fields after the handler returns.
                ClickLpNum = e.RowIndex
                ClickUnitNum = 4
                ' Calibration is offered only when the loop found by the row's name has an input
                ' type other than IT_NONE.
                If goLoops(4, GetLpIndexFromName(grdData5.Rows(ClickLpNum).Cells("U5LpName").Value, 4)).InputType = B310CTRL.clsB310Loop.InType.IT_NONE Then
                    mnuCal.Enabled = False
                Else
                    mnuCal.Enabled = True
                End If
                ' The menu point is built from form, grid and row offsets. With form top 100, grid
                ' top 40, row height 22, header 25, row 2 and e.Y 5, Y is 100 + 40 + 22*3 + 25 + 5
                ' = 236; X is form left plus e.X.
                mnuPopup.Show(Me.Left + e.X, Me.Top + grdData5.Top + ((grdData5.Rows(0).Height * (ClickLpNum + 1)) + grdData5.ColumnHeadersHeight) + e.Y)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Right-click menu for unit 5, set up the same way from grdData6's U6LpName column.
    ''' </summary>
    Private Sub grdData6_CellMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdData6.CellMouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If e.RowIndex < grdData6.RowCount - 1 And e.RowIndex >= 0 Then
                ClickLpNum = e.RowIndex
                ClickUnitNum = 5
                If goLoops(5, GetLpIndexFromName(grdData6.Rows(ClickLpNum).Cells("U6LpName").Value, 5)).InputType = B310CTRL.clsB310Loop.InType.IT_NONE Then
                    mnuCal.Enabled = False
                Else
                    mnuCal.Enabled = True
                End If
                mnuPopup.Show(Me.Left + e.X, Me.Top + grdData6.Top + ((grdData6.Rows(0).Height * (ClickLpNum + 1)) + grdData6.ColumnHeadersHeight) + e.Y)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Right-click menu for unit 6, from grdData7's U7LpName column.
    ''' </summary>
    Private Sub grdData7_CellMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdData7.CellMouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If e.RowIndex < grdData7.RowCount - 1 And e.RowIndex >= 0 Then
                ClickLpNum = e.RowIndex
                ClickUnitNum = 6
                If goLoops(6, GetLpIndexFromName(grdData7.Rows(ClickLpNum).Cells("U7LpName").Value, 6)).InputType = B310CTRL.clsB310Loop.InType.IT_NONE Then
                    mnuCal.Enabled = False
                Else
                    mnuCal.Enabled = True
                End If
                mnuPopup.Show(Me.Left + e.X, Me.Top + grdData7.Top + ((grdData7.Rows(0).Height * (ClickLpNum + 1)) + grdData7.ColumnHeadersHeight) + e.Y)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Right-click menu for unit 7, from grdData8's U8LpName column.
    ''' </summary>
    Private Sub grdData8_CellMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdData8.CellMouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If e.RowIndex < grdData8.RowCount - 1 And e.RowIndex >= 0 Then
                ClickLpNum = e.RowIndex
                ClickUnitNum = 7
                If goLoops(7, GetLpIndexFromName(grdData8.Rows(ClickLpNum).Cells("U8LpName").Value, 7)).InputType = B310CTRL.clsB310Loop.InType.IT_NONE Then
                    mnuCal.Enabled = False
                Else
                    mnuCal.Enabled = True
                End If
                mnuPopup.Show(Me.Left + e.X, Me.Top + grdData8.Top + ((grdData8.Rows(0).Height * (ClickLpNum + 1)) + grdData8.ColumnHeadersHeight) + e.Y)
            End If
        End If
    End Sub
    Private Sub mnuAddModule_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAddModule.Click
        Call AddIOModule()
    End Sub
    Private Sub mnuRemoveModule_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRemoveModule.Click
        RemoveIOModule()
    End Sub
    ''' <summary>
    ''' Adds a module in the lowest free slot. It asks for a port and name, writes the port to the
    ''' registry and opens a control bus on it. If the first controller answers, it shows the slot's
    ''' tab and resets the slot's settings and loops.
    ''' </summary>
    Private Sub AddIOModule()
        Dim rs As Microsoft.Win32.RegistryKey
        Dim RegPath As String = "SOFTWARE\\DorvoRia\\Analog IO Module"
        Dim strVal() As String = New String(7) {}
        Dim frmAdd As frmAddModule
        Dim PortNum As Integer
        Dim CPort As String
        Dim UnitNames() As String = New String(7) {}
        Dim i As Integer
        ' The value 8 stays as the marker for no free slot when all eight tab pages are already
        ' shown.
        Dim NewIndex As Integer = 8
        CfgBusyFlag = True 'disables the polling
        ' A slot is free when tabDispUnits has no page named TabPage plus its number. For example,
        ' with TabPage0 and TabPage1 shown, NewIndex becomes 2.
        For i = 0 To 7
            If Not tabDispUnits.TabPages.ContainsKey("TabPage" & i) Then
                NewIndex = i
                Exit For
            End If
        Next
        If NewIndex > 7 Then
            MsgBox("You must remove a module before any more can be added.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
            ' The busy flag is cleared on each early exit so polling can resume.
            CfgBusyFlag = False
            Exit Sub
        End If
        ' rs stays open for writing until rs.Close below, so the new port can be saved through the
        ' same key.
        rs = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RegPath)
        ' A missing value reads as "", so a slot never configured hands an empty port name to the
        ' dialog.
        strVal(0) = CStr(rs.GetValue("Unit0 Comm Port", "")) 'if key does not exist, it is created
        strVal(1) = CStr(rs.GetValue("Unit1 Comm Port", ""))
        strVal(2) = CStr(rs.GetValue("Unit2 Comm Port", ""))
        strVal(3) = CStr(rs.GetValue("Unit3 Comm Port", ""))
        strVal(4) = CStr(rs.GetValue("Unit4 Comm Port", ""))
        strVal(5) = CStr(rs.GetValue("Unit5 Comm Port", "")) 'assign config data to array
        strVal(6) = CStr(rs.GetValue("Unit6 Comm Port", ""))
        strVal(7) = CStr(rs.GetValue("Unit7 Comm Port", "")) 'assign config data to array
        For i = 0 To 7
            UnitNames(i) = UnitIni(i).UnitName
        Next i
        ' The dialog gets every slot's port and name along with the target slot number.
        frmAdd = New frmAddModule
        frmAdd.PortNames = strVal
        frmAdd.UnitNames = UnitNames
        frmAdd.UnitNum = NewIndex
        frmAdd.Mode = "Add"
        ' The default name is one-based: slot 2 becomes "Analog IO 3".
        frmAdd.ModuleName = "Analog IO " & (NewIndex + 1)
        frmAdd.ShowDialog()
        If frmAdd.DialogResult = DialogResult.OK Then
            CPort = frmAdd.Port
            ' An empty or Nothing port leaves everything unchanged, even after OK.
            If CPort IsNot Nothing AndAlso CPort <> "" Then
                ' The registry and CommPort take the new port before communication is tried, and
                ' keep it if the attempt fails.
                rs.SetValue("Unit" & NewIndex & " Comm Port", CPort) 'write new port
                CommPort(NewIndex) = CPort
                If objControlBus(NewIndex) IsNot Nothing Then objControlBus(NewIndex).Dispose() 'in case there is a partially defined instance
                Dim tcount As Integer = 0
                Dim cflag As Boolean = False
                ' Drops the first three characters and parses the rest, so "COM12" gives 12.
                PortNum = CInt(Microsoft.VisualBasic.Right(CPort, Len(CPort) - 3))
                ' The bus opens at 38400 baud, and only controller 0 of the bus is used for the
                ' unit.
                objControlBus(NewIndex) = New B310CTRL.clsB310ControlBus(PortNum, 38400)
                objControlBus(NewIndex).StartComm()
                objController(NewIndex) = objControlBus(NewIndex).Controllers(0)
                ' Polls every 200 ms. tcount rises from 0 to 5 on failures and the loop ends once
                ' it passes 4, so there are at most five checks over about one second, with the UI
                ' thread blocked throughout.
                Do Until cflag Or tcount > 4
                    System.Threading.Thread.Sleep(200)
                    If objControlBus(NewIndex).Controllers(0).Active Then
                        cflag = True
                    Else
                        tcount += 1
                    End If
                Loop
                If cflag Then 'successful
                    ' Adding the page to tabDispUnits takes it out of the hidden tabUnits, since a
                    ' tab page has only one parent.
                    tabDispUnits.TabPages.Add(tabUnits.TabPages("TabPage" & NewIndex))
                    tabDispUnits.TabPages("TabPage" & NewIndex).Text = frmAdd.ModuleName
                    If System.IO.File.Exists(WRITEDRIVE & "Active\CONTROL" & NewIndex & ".CFG") Then
                        System.IO.File.Delete(WRITEDRIVE & "Active\CONTROL" & NewIndex & ".CFG") 'in case there is an old *.cfg file
                    End If
                    ' LoadingDefFlag is set before FillUnitIni fills this slot and is not cleared
                    ' in this routine.
                    LoadingDefFlag = True
                    FillUnitIni(NewIndex)
                    UnitIni(NewIndex).UnitName = frmAdd.ModuleName
                    SaveControlIniValue(NewIndex, "UnitName", UnitIni(NewIndex).UnitName) 'updates the file and the DLL
                    ' Every loop of the new unit is bound to its controller object and marked with
                    ' LoopType -1 and the name "None".
                    For i = 0 To TRACES_PER_UNIT - 1
                        goLoops(NewIndex, i) = objController(NewIndex).Loops(i)
                        goLoops(NewIndex, i).LoopType = -1
                        goLoops(NewIndex, i).LpName = "None"
                    Next i
                    MsgBox("Analog IO Module added successfully.  Please note that the module will not appear in OPC clients until they are re-started.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                Else
                    ' On failure the bus is disposed and both references are cleared, and the slot
                    ' gets no tab.
                    MsgBox("Failed to establish communications with IO module " & frmAdd.ModuleName & ".", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                    objControlBus(NewIndex).Dispose()
                    objControlBus(NewIndex) = Nothing
                    objController(NewIndex) = Nothing
                End If
            End If
        End If
        ' Every path past the free-slot check ends here, so the key, the dialog and the busy flag
        ' are released whatever the dialog result was.
        rs.Close()
        frmAdd.Dispose() 'prepare frmAddModule for closing
        frmAdd = Nothing
        CfgBusyFlag = False
    End Sub
    ''' <summary>
    ''' Removes the module on the selected tab. After the OPC and confirmation checks, it clears the
    ''' grid, hides the tab and marks the port "none" in the registry and CommPort. It then removes
    ''' the unit's loops from OPC, releases its bus and deletes its CFG file.
    ''' </summary>
    Private Sub RemoveIOModule()
        Dim rs As Microsoft.Win32.RegistryKey
        Dim RegPath As String
        Dim strVal As String
        Dim Res As MsgBoxResult
        Dim i As Integer
        CfgBusyFlag = True
        If Not OPCConn Is Nothing Then
            ' A connection count above one blocks removal.
            If OPCConn.ConnCount > 1 Then
                Res = MsgBox("There are one or more OPC clients connected.All clients must be disconnected before removing a module.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                CfgBusyFlag = False
                Exit Sub
            End If
        End If
        ' With no tab selected there is nothing to remove.
        If tabDispUnits.SelectedTab Is Nothing Then
            CfgBusyFlag = False
            Exit Sub
        End If
        ' DefaultButton2 makes No the default, so pressing Enter does not remove the module.
        Res = MsgBox("Are you sure you want to remove " & tabDispUnits.SelectedTab.Text & " from the configuration?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "QUAVOVEX Analog Input/Output Module")
        If Res = MsgBoxResult.No Then
            CfgBusyFlag = False
            Exit Sub 'did not confirm the removal
        End If
        RegPath = "SOFTWARE\\DorvoRia\\Analog IO Module"
        ' The unit number is the last character of the tab name: "TabPage3" gives unit 3, whose
        ' grid is grdData4. A name without a trailing digit skips every step, and only the flag is
        ' cleared.
        If IsNumeric(Microsoft.VisualBasic.Right(tabDispUnits.SelectedTab.Name, 1)) Then
            Dim UnitNum As Integer = CInt(Microsoft.VisualBasic.Right(tabDispUnits.SelectedTab.Name, 1)) 'get the unit number
            Dim grd As DataGridView = CType(tabDispUnits.TabPages.Item("TabPage" & UnitNum).Controls.Item("grdData" & UnitNum + 1), DataGridView) 'base offsize 1
            grd.Rows.Clear() 'clear the grid
            ' A tab that stays (or none) is selected before the page moves out: Mono paints the tabs
            ' while the page moves, with a selection that may point past the last page.
            tabDispUnits.SelectedIndex = If(tabDispUnits.TabPages.Count = 1, -1, If(tabDispUnits.SelectedIndex = 0, 1, 0))
            ' Under the selection rule above, with three pages and page 0 selected, page 1 becomes
            ' selected; with any other page selected, page 0 does; a lone page leaves no
            ' selection.
            tabUnits.TabPages.Add(tabDispUnits.TabPages.Item("TabPage" & UnitNum)) 'move the tab back to the hiddent tab control
            rs = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RegPath)
            strVal = "Unit" & UnitNum & " Comm Port"
            ' The slot's registry value is kept but set to "none" rather than deleted.
            rs.SetValue(strVal, "none")
            rs.Close()
            CommPort(UnitNum) = "none"
            ' Every loop index from 0 to TRACES_PER_UNIT - 1 is removed from OPC, with no check of
            ' whether it was in use.
            For i = 0 To TRACES_PER_UNIT - 1 'remove items from OPC
                RemoveLoopOPCItems(UnitNum, i)
            Next i
            ' The controller reference is dropped before the bus it came from is disposed.
            If objController(UnitNum) IsNot Nothing Then
                objController(UnitNum) = Nothing
            End If
            If objControlBus(UnitNum) IsNot Nothing Then
                objControlBus(UnitNum).Dispose()
                objControlBus(UnitNum) = Nothing
            End If
            If System.IO.File.Exists(WRITEDRIVE & "Active\CONTROL" & UnitNum & ".CFG") Then 'delete the *.CFG file
                System.IO.File.Delete(WRITEDRIVE & "Active\CONTROL" & UnitNum & ".CFG") 'delete the *.CFG file
            End If
        End If
        ' Also reached when the tab name has no trailing digit.
        CfgBusyFlag = False
    End Sub
    Private Sub mnuEditModules_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditModules.Click
        Call EditModuleConfig()
    End Sub
    ''' <summary>
    ''' Edits the selected module, where the dialog may change its name, its port or both. A new
    ''' name must differ from every other slot's name, and it rebuilds the unit's OPC items. A port
    ''' change, or a missing or mismatched bus, rebuilds the control bus and reloads every loop.
    ''' </summary>
    Private Sub EditModuleConfig()
        Dim rs As Microsoft.Win32.RegistryKey
        Dim RegPath As String = "SOFTWARE\\DorvoRia\\Analog IO Module"
        Dim strVal() As String = New String(7) {}
        Dim Res As MsgBoxResult
        Dim UnitNum As Integer
        Dim frmAdd As frmAddModule
        Dim i As Integer
        Dim UnitNames() As String = New String(7) {}
        Dim Ind As Integer
        Dim PName As String
        CfgBusyFlag = True
        If Not OPCConn Is Nothing Then
            If OPCConn.ConnCount > 1 Then
                Res = MsgBox("There are one or more OPC clients connected.  All clients must be disconnected before changing the module configuration.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                CfgBusyFlag = False
                Exit Sub
            End If
        End If
        If tabDispUnits.SelectedTab Is Nothing Then
            CfgBusyFlag = False
            Exit Sub
        End If
        ' A tab whose name does not end in a digit is left alone.
        If Not IsNumeric((Microsoft.VisualBasic.Right(tabDispUnits.SelectedTab.Name, 1))) Then
            CfgBusyFlag = False
            Exit Sub
        End If
        UnitNum = CInt(Microsoft.VisualBasic.Right(tabDispUnits.SelectedTab.Name, 1))
        rs = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RegPath)
        strVal(0) = CStr(rs.GetValue("Unit0 Comm Port", "")) 'if key does not exist, it is created
        strVal(1) = CStr(rs.GetValue("Unit1 Comm Port", ""))
        strVal(2) = CStr(rs.GetValue("Unit2 Comm Port", ""))
        strVal(3) = CStr(rs.GetValue("Unit3 Comm Port", ""))
        strVal(4) = CStr(rs.GetValue("Unit4 Comm Port", ""))
        strVal(5) = CStr(rs.GetValue("Unit5 Comm Port", "")) 'assign config data to array
        strVal(6) = CStr(rs.GetValue("Unit6 Comm Port", ""))
        strVal(7) = CStr(rs.GetValue("Unit7 Comm Port", "")) 'assign config data to array
        ' The key is closed here and reopened only if a port must be written.
        rs.Close()
        For i = 0 To 7
            UnitNames(i) = UnitIni(i).UnitName
        Next i
        frmAdd = New frmAddModule
        frmAdd.PortNames = strVal
        frmAdd.UnitNames = UnitNames
        frmAdd.UnitNum = UnitNum
        ' The dialog starts from this slot's registry port and its current name.
        frmAdd.Port = strVal(UnitNum) 'current port number
        frmAdd.ModuleName = UnitIni(UnitNum).UnitName
        frmAdd.Mode = "Edit"
        frmAdd.ShowDialog()
        If frmAdd.DialogResult = DialogResult.OK Then
            If frmAdd.ModuleName <> UnitIni(UnitNum).UnitName Then 'changed
                For i = 0 To 7
                    ' The new name differs from this slot's own name, so a match can only come
                    ' from another slot.
                    If UnitIni(i).UnitName = frmAdd.ModuleName Then 'already exists
                        Res = MsgBox("This unit name is already in use.  All unit names must be unique.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                        ' On a duplicate the whole edit is dropped, including any port change
                        ' chosen in the same dialog.
                        frmAdd.Dispose()
                        CfgBusyFlag = False
                        Exit Sub
                    End If
                Next i
                ' OPC items are removed while UnitIni still holds the old name, and added back
                ' after the new name is saved.
                For i = 0 To TRACES_PER_UNIT - 1
                    RemoveLoopOPCItems(UnitNum, i)
                Next i
                UnitIni(UnitNum).UnitName = frmAdd.ModuleName
                tabDispUnits.SelectedTab.Text = UnitIni(UnitNum).UnitName
                SaveControlIniValue(UnitNum, "UnitName", UnitIni(UnitNum).UnitName) 'updates the file and the DLL
                For i = 0 To TRACES_PER_UNIT - 1
                    AddLoopOPCItems(UnitNum, i)
                Next i
            End If
            ' The port number is parsed as in AddIOModule ("COM7" gives 7) and compared below with
            ' the live bus's CommPort.
            Ind = CInt(Microsoft.VisualBasic.Right(frmAdd.Port, Len(frmAdd.Port) - 3))
            ' The bus is rebuilt if the chosen port differs from the registry or from the port the
            ' live bus is using, even when the registry already matches, or when an earlier
            ' reconnect failed and left no bus.
            If frmAdd.Port <> strVal(UnitNum) OrElse objControlBus(UnitNum) Is Nothing OrElse Ind <> objControlBus(UnitNum).CommPort Then
                rs = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RegPath)
                PName = "Unit" & UnitNum & " Comm Port"
                rs.SetValue(PName, frmAdd.Port) 'write new port
                rs.Close()
                CommPort(UnitNum) = frmAdd.Port
                If objController(UnitNum) IsNot Nothing Then
                    objController(UnitNum) = Nothing
                End If
                If objControlBus(UnitNum) IsNot Nothing Then
                    objControlBus(UnitNum).Dispose()
                    objControlBus(UnitNum) = Nothing
                End If
                Dim tcount As Integer = 0
                Dim cflag As Boolean = False
                ' Same connect-and-wait as AddIOModule: up to five checks 200 ms apart before
                ' giving up.
                objControlBus(UnitNum) = New B310CTRL.clsB310ControlBus(Ind, 38400)
                objControlBus(UnitNum).StartComm()
                objController(UnitNum) = objControlBus(UnitNum).Controllers(0)
                Do Until cflag Or tcount > 4
                    System.Threading.Thread.Sleep(200)
                    If objControlBus(UnitNum).Controllers(0).Active Then
                        cflag = True
                    Else
                        tcount += 1
                    End If
                Loop
                If cflag Then
                    ' On success every loop is rebound to the new controller, renamed "None" and
                    ' passed to SendFileDBtoDLL.
                    For i = 0 To TRACES_PER_UNIT - 1
                        goLoops(UnitNum, i) = objController(UnitNum).Loops(i)
                        goLoops(UnitNum, i).LpName = "None"
                        Call SendFileDBtoDLL(UnitNum, i)
                    Next i
                Else
                    ' The unit is cleared before the message, so the timer does not refresh its
                    ' grid from the loops of the disposed bus while the message is open.
                    objControlBus(UnitNum).Dispose()
                    objControlBus(UnitNum) = Nothing
                    objController(UnitNum) = Nothing
                    MsgBox("Failed to establish communications with IO module " & frmAdd.ModuleName & ".", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                End If
            End If
        End If
        ' Reached by every path past the duplicate-name check; the tab stays shown even if the
        ' reconnect failed.
        frmAdd.Dispose()
        CfgBusyFlag = False
    End Sub
End Class
End Namespace
