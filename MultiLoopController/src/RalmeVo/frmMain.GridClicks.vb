' Handles mouse input on the per-unit loop grids. Each grid grdDataN stands for unit index N-1 and
' holds loop names in its "U{N}LpName" column, which GetLpIndexFromName turns into a loop slot
' index. A left click on a named row opens a gauge dialog for that loop. A left click on a row
' with no name finds the lowest unused slot, opens the Add Loop dialog for it, then adds that
' loop's OPC items, and either path ends by redrawing the unit's grid. A right click stores the
' row and unit in ClickLpNum and ClickUnitNum, sets whether calibration can be chosen, and shows
' the popup menu, while Timer1 is stopped whenever a modal dialog is open.
Namespace RalmeVo
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Left click on the Unit 2 grid, which passes unit index 1 to every call below; the grdData3,
    ''' grdData4 and grdData5 handlers repeat this body with indices 2, 3 and 4.
    ''' </summary>
    Private Sub grdData2_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdData2.CellClick
        Dim frmAddLp As frmAddLoop
        Dim frmGauge As frmGauge
        Dim lpName As String
        Dim lpNum As Integer

        Try
            lpNum = e.RowIndex
            ' A header click gives row -1 and is ignored; every other row below Rows.Count passes,
            ' so unlike the right-click handlers the last row is accepted here.
            If lpNum < 0 Or lpNum >= grdData2.Rows.Count Then Exit Sub

            ' In Visual Basic a Nothing string compares equal to "", so a cell with no value takes
            ' the add-loop branch.
            lpName = grdData2.Rows(lpNum).Cells("U2LpName").Value

            If lpName <> "" Then
                'Select the gauge view.
                lpNum = GetLpIndexFromName(lpName, 1)
                ' From here on lpNum holds the loop's slot index, not the grid row; an
                ' out-of-range result ends the handler before Timer1 is touched, so the timer
                ' needs no restart and the grid is not redrawn.
                If lpNum < 0 Or lpNum > TRACES_PER_UNIT - 1 Then Exit Sub

                frmGauge = New frmGauge
                frmGauge.UnitNum = 1
                frmGauge.LpIndex = lpNum
                frmGauge.lblLoopName.Text = lpName
                ' Stopping the timer before ShowDialog keeps its ticks from running while the
                ' modal gauge is open, and it is restarted as soon as ShowDialog returns.
                Timer1.Enabled = False
                frmGauge.ShowDialog()
                Timer1.Enabled = True

            Else
                'Add a new loop.
                lpNum = GetLowestUnusedLoop(1)
                ' The new loop goes into the lowest free slot; if that slot is out of range
                ' nothing is opened and the grid keeps its current contents.
                If lpNum < 0 Or lpNum > TRACES_PER_UNIT - 1 Then Exit Sub

                'Start the Add Loop form.
                frmAddLp = New frmAddLoop
                frmAddLp.UnitNum = 1
                frmAddLp.LoopNum = lpNum
                Timer1.Enabled = False
                frmAddLp.ShowDialog()
                ' Runs once the dialog closes, whatever result the dialog ended with, using the
                ' same unit and slot handed to the form, and before the timer resumes.
                AddLoopOPCItems(1, lpNum)
                Timer1.Enabled = True
            End If

            ' Reached from both branches; the Exit Sub guards above skip this redraw.
            UpdateGrid(1) 'Update the Unit 1 grid.

        Catch ex As Exception
            ' The timer is restarted here as well because an exception thrown while a dialog was
            ' open would otherwise leave it stopped for good.
            MsgBox(ex.ToString)
            Timer1.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as grdData2_CellClick for the Unit 3 grid, with unit index 2 and the U3LpName
    ''' column.
    ''' </summary>
    Private Sub grdData3_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdData3.CellClick
        Dim frmAddLp As frmAddLoop
        Dim frmGauge As frmGauge
        Dim lpName As String
        Dim lpNum As Integer

        Try
            lpNum = e.RowIndex
            If lpNum < 0 Or lpNum >= grdData3.Rows.Count Then Exit Sub

            lpName = grdData3.Rows(lpNum).Cells("U3LpName").Value

            If lpName <> "" Then
                'Select the gauge view.
                lpNum = GetLpIndexFromName(lpName, 2)
                If lpNum < 0 Or lpNum > TRACES_PER_UNIT - 1 Then Exit Sub

                frmGauge = New frmGauge
                frmGauge.UnitNum = 2
                frmGauge.LpIndex = lpNum
                frmGauge.lblLoopName.Text = lpName
                Timer1.Enabled = False
                frmGauge.ShowDialog()
                Timer1.Enabled = True

            Else
                'Add a new loop.
                lpNum = GetLowestUnusedLoop(2)
                If lpNum < 0 Or lpNum > TRACES_PER_UNIT - 1 Then Exit Sub

                'Start the Add Loop form.
                frmAddLp = New frmAddLoop
                frmAddLp.UnitNum = 2
                frmAddLp.LoopNum = lpNum
                Timer1.Enabled = False
                frmAddLp.ShowDialog()
                AddLoopOPCItems(2, lpNum)
                Timer1.Enabled = True
            End If

            UpdateGrid(2) 'Update the Unit 2 grid.

        Catch ex As Exception
            MsgBox(ex.ToString)
            Timer1.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Same flow for the Unit 4 grid, with unit index 3 and the U4LpName column.
    ''' </summary>
    Private Sub grdData4_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdData4.CellClick
        Dim frmAddLp As frmAddLoop
        Dim frmGauge As frmGauge
        Dim lpName As String
        Dim lpNum As Integer

        Try
            lpNum = e.RowIndex
            If lpNum < 0 Or lpNum >= grdData4.Rows.Count Then Exit Sub

            lpName = grdData4.Rows(lpNum).Cells("U4LpName").Value

            If lpName <> "" Then
                'Select the gauge view.
                lpNum = GetLpIndexFromName(lpName, 3)
                If lpNum < 0 Or lpNum > TRACES_PER_UNIT - 1 Then Exit Sub

                frmGauge = New frmGauge
                frmGauge.UnitNum = 3
                frmGauge.LpIndex = lpNum
                frmGauge.lblLoopName.Text = lpName
                Timer1.Enabled = False
                frmGauge.ShowDialog()
                Timer1.Enabled = True

            Else
                'Add a new loop.
                lpNum = GetLowestUnusedLoop(3)
                If lpNum < 0 Or lpNum > TRACES_PER_UNIT - 1 Then Exit Sub

                'Start the Add Loop form.
                frmAddLp = New frmAddLoop
                frmAddLp.UnitNum = 3
                frmAddLp.LoopNum = lpNum
                Timer1.Enabled = False
                frmAddLp.ShowDialog()
                AddLoopOPCItems(3, lpNum)
                Timer1.Enabled = True
            End If

            UpdateGrid(3) 'Update the Unit 3 grid.

        Catch ex As Exception
            MsgBox(ex.ToString)
            Timer1.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Right-click on the Unit 1 grid (unit index 0); the grdData2 to grdData4 handlers differ only
    ''' in grid, column name and unit index.
    ''' </summary>
    Private Sub grdData1_CellMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdData1.CellMouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Only rows 0 to RowCount-2 open the menu, so a header click (-1) and the grid's last
            ' row are both ignored.
            If e.RowIndex < grdData1.RowCount - 1 And e.RowIndex >= 0 Then
                ' The row index is kept in a form field, so it outlives this handler. The grid
                ' lists only active loops, so the loop itself is found by the row's name.
                ClickLpNum = e.RowIndex
                ' ClickUnitNum is zero-based, one less than the number in the grid's name.
                ClickUnitNum = 0
                ' Calibration is disabled for loops with no input (IT_NONE).
                If goLoops(0, GetLpIndexFromName(grdData1.Rows(ClickLpNum).Cells("U1LpName").Value, 0)).InputType = B310CTRL.clsB310Loop.InType.IT_NONE Then
                    mnuCal.Enabled = False
                Else
                    mnuCal.Enabled = True
                End If
                ' The menu is placed from the form's corner plus the grid's offset, the row's
                ' height times (row + 1), the header height and the click offset; for example Left
                ' 100, X 20 gives 120, and Top 50, grid Top 30, row height 22 on row 2 (66),
                ' header 25 and Y 5 give 176.
                mnuPopup.Show(Me.Left + e.X, Me.Top + grdData1.Top + grdData1.Rows.Item(0).Height * (ClickLpNum + 1) + grdData1.ColumnHeadersHeight + e.Y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Right-click for the Unit 2 grid, storing unit index 1 and checking goLoops(1, …).
    ''' </summary>
    Private Sub grdData2_CellMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdData2.CellMouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If e.RowIndex < grdData2.RowCount - 1 And e.RowIndex >= 0 Then
                ClickLpNum = e.RowIndex
                ClickUnitNum = 1
                If goLoops(1, GetLpIndexFromName(grdData2.Rows(ClickLpNum).Cells("U2LpName").Value, 1)).InputType = B310CTRL.clsB310Loop.InType.IT_NONE Then
                    mnuCal.Enabled = False
                Else
                    mnuCal.Enabled = True
                End If
                mnuPopup.Show(Me.Left + e.X, Me.Top + grdData2.Top + grdData2.Rows.Item(0).Height * (ClickLpNum + 1) + grdData2.ColumnHeadersHeight + e.Y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Right-click for the Unit 3 grid, storing unit index 2 and checking goLoops(2, …).
    ''' </summary>
    Private Sub grdData3_CellMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdData3.CellMouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If e.RowIndex < grdData3.RowCount - 1 And e.RowIndex >= 0 Then
                ClickLpNum = e.RowIndex
                ClickUnitNum = 2
                If goLoops(2, GetLpIndexFromName(grdData3.Rows(ClickLpNum).Cells("U3LpName").Value, 2)).InputType = B310CTRL.clsB310Loop.InType.IT_NONE Then
                    mnuCal.Enabled = False
                Else
                    mnuCal.Enabled = True
                End If
                mnuPopup.Show(Me.Left + e.X, Me.Top + grdData3.Top + grdData3.Rows.Item(0).Height * (ClickLpNum + 1) + grdData3.ColumnHeadersHeight + e.Y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Right-click for the Unit 4 grid, storing unit index 3 and checking goLoops(3, …).
    ''' </summary>
    Private Sub grdData4_CellMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdData4.CellMouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If e.RowIndex < grdData4.RowCount - 1 And e.RowIndex >= 0 Then
                ClickLpNum = e.RowIndex
                ClickUnitNum = 3
                If goLoops(3, GetLpIndexFromName(grdData4.Rows(ClickLpNum).Cells("U4LpName").Value, 3)).InputType = B310CTRL.clsB310Loop.InType.IT_NONE Then
                    mnuCal.Enabled = False
                Else
                    mnuCal.Enabled = True
                End If
                mnuPopup.Show(Me.Left + e.X, Me.Top + grdData4.Top + grdData4.Rows.Item(0).Height * (ClickLpNum + 1) + grdData4.ColumnHeadersHeight + e.Y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as grdData2_CellClick for the Unit 5 grid, with unit index 4 and the U5LpName
    ''' column.
    ''' </summary>
    Private Sub grdData5_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdData5.CellClick
        Dim frmAddLp As frmAddLoop
        Dim frmGauge As frmGauge
        Dim lpName As String
        Dim lpNum As Integer

        Try
            lpNum = e.RowIndex
            If lpNum < 0 Or lpNum >= grdData5.Rows.Count Then Exit Sub

            lpName = grdData5.Rows(lpNum).Cells("U5LpName").Value

            If lpName <> "" Then
                'Select the gauge view.
                lpNum = GetLpIndexFromName(lpName, 4)
                If lpNum < 0 Or lpNum > TRACES_PER_UNIT - 1 Then Exit Sub

                frmGauge = New frmGauge
                frmGauge.UnitNum = 4
                frmGauge.LpIndex = lpNum
                frmGauge.lblLoopName.Text = lpName
                Timer1.Enabled = False
                frmGauge.ShowDialog()
                Timer1.Enabled = True

            Else
                'Add a new loop.
                lpNum = GetLowestUnusedLoop(4)
                ' If no slot in range 0 to TRACES_PER_UNIT-1 is returned, the Add Loop form is
                ' never created.
                If lpNum < 0 Or lpNum > TRACES_PER_UNIT - 1 Then Exit Sub

                'Start the Add Loop form.
                frmAddLp = New frmAddLoop
                frmAddLp.UnitNum = 4
                frmAddLp.LoopNum = lpNum
                Timer1.Enabled = False
                frmAddLp.ShowDialog()
                ' OPC items for unit index 4 are added only after the dialog has closed, while
                ' Timer1 is still stopped.
                AddLoopOPCItems(4, lpNum)
                Timer1.Enabled = True
            End If

            ' Redraws unit index 4's grid whichever dialog was shown.
            UpdateGrid(4) 'Update the Unit 4 grid.

        Catch ex As Exception
            MsgBox(ex.ToString)
            Timer1.Enabled = True
        End Try

    End Sub
End Class
End Namespace
