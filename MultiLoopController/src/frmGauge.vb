' Shows and edits one control loop's live values. The loop is picked by the unit number and loop
' index, which are set through the two properties before the form is shown. On load, and again
' after the configuration dialog, InitForm caches the loop's types, picks the number format and
' rebuilds the mode list. A timer then calls UpdateForm to copy values from the shared goLoops
' table into the controls. Background colour acts as an edit flag: typing turns a box pink, the
' refresh skips pink boxes, and Enter or leaving the box sends the value through a Change routine
' and turns it white again.
Option Explicit On

Imports B310CTRL.clsB310Loop
Imports MultiLoopController.RalmeVo
Public Class frmGauge

    ' ********************************************************************************************
    ' ** Module Variables
    ' **

    Private mLpIndex As Integer         'Global pointer to current loop info
    ''' <summary>
    ''' Together with mLpIndex, this selects the loop that every goLoops(mUnit, mLpIndex) read and
    ''' Change call in this form uses.
    ''' </summary>
    Private mUnit As Integer            'Unit Number

    ''' <summary>
    ''' Copied from the loop in InitForm, or set to the NONE value when the index is out of range.
    ''' IT_NONE hides the gain boxes, disables calibration and leaves Auto out of the mode list.
    ''' </summary>
    Private mInpType As InType          'Loop Input Type
    Private mOutAType As OutType        'Loop Output Type A
    Private mOutBType As OutType        'Loop Output Type B
    Private mLpType As LpType           'Loop Type


    ''' <summary>
    ''' True only while UpdateForm writes to controls, so the TextChanged and SelectedIndexChanged
    ''' handlers can tell refresh writes apart from user edits.
    ''' </summary>
    Private mUpdateFlag As Boolean = False
    ''' <summary>
    ''' True while the mode list is open, so a timer refresh does not replace the item the user is
    ''' choosing.
    ''' </summary>
    Private mDropDownFlag As Boolean = False
    ''' <summary>
    ''' Set in InitForm from the loop's decimal places and used for the present value, setpoint and
    ''' both limits. The gains and the output use fixed formats instead.
    ''' </summary>
    Private strFormat As String         'Present Value and SP number formatting

    ' ****************************************************************************************************
    ' ** Loop Number PROPERTY
    ' **
    Public Property LpIndex() As Integer
        Get
            Return mLpIndex
        End Get
        Set(ByVal vNewValue As Integer)
            mLpIndex = vNewValue
        End Set
    End Property
    ''' <summary>
    ''' Set this and LpIndex before the form is shown, because Load runs InitForm, which reads
    ''' goLoops with both values.
    ''' </summary>
    Public Property UnitNum() As Integer
        Get
            Return mUnit
        End Get
        Set(ByVal vNewValue As Integer)
            mUnit = vNewValue
        End Set
    End Property

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Timer1.Enabled = False
        ' Closing a dialog shown with ShowDialog only hides it, so the same instance can be shown
        ' again. The timer is stopped first so no refresh runs while hidden.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the configuration dialog for this loop with the refresh timer stopped, so no tick
    ''' reads the loop while it is being edited. If the dialog leaves LoopNum at -1, this form
    ''' closes. Otherwise InitForm rereads the loop, because its types and decimal places may have
    ''' changed.
    ''' </summary>
    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        Dim LoopNumForm As New frmAddLoop

        LoopNumForm.LoopNum = mLpIndex
        LoopNumForm.UnitNum = mUnit
        Timer1.Enabled = False

        LoopNumForm.ShowDialog()
        LoopNumForm.Dispose()

        If LoopNumForm.LoopNum = -1 Then
            Me.Close()
            Exit Sub
        End If
        InitForm()

        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Stops the refresh on every close path, including the title bar button, and not only through
    ''' btnClose.
    ''' </summary>
    Private Sub frmGauge_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Timer1.Enabled = False
    End Sub

    Private Sub frmGauge_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitForm()
    End Sub

    ''' <summary>
    ''' Resets the form for the loop named by mUnit and mLpIndex: number format, edit colours, gain
    ''' visibility and mode list, then one refresh before the timer starts. It also runs after
    ''' reconfiguration, so each step must work on a form that is already loaded.
    ''' </summary>
    Private Sub InitForm()

        btnClose.Focus()

        'QUAVOVEX-1291 (outside loops 0 to 31 the format stays as it was)
        Select Case If(mLpIndex >= 0 And mLpIndex < TRACES_PER_UNIT, goLoops(mUnit, mLpIndex).DecimalPlaces, -1)
            ' Example: DecimalPlaces 2 gives "F2", so a setpoint of 12.345 shows as 12.35. A value
            ' above 4 matches no case and also keeps the previous format.
            Case 0
                strFormat = "F0"
            Case 1
                strFormat = "F1"
            Case 2
                strFormat = "F2"
            Case 3
                strFormat = "F3"
            Case 4
                strFormat = "F4"
        End Select

        ' Turning every box white drops any pending pink edit, so the UpdateForm call below fills
        ' all of them from the loop.
        txtSP.BackColor = Color.White
        txtPGain.BackColor = Color.White
        txtIGain.BackColor = Color.White
        txtSPHigh.BackColor = Color.White
        txtSPLow.BackColor = Color.White
        cmbMode.BackColor = Color.White

        ' Outside 0 to TRACES_PER_UNIT - 1 the form shows no loop: the types fall back to NONE and
        ' UpdateForm returns at once.
        If mLpIndex >= 0 And mLpIndex < TRACES_PER_UNIT Then
            mLpType = goLoops(mUnit, mLpIndex).LoopType
            mInpType = goLoops(mUnit, mLpIndex).InputType
            mOutAType = goLoops(mUnit, mLpIndex).OutputTypeA
            mOutBType = goLoops(mUnit, mLpIndex).OutputTypeB
        Else
            mLpType = LpType.LT_NONE
            mInpType = InType.IT_NONE
            mOutAType = OutType.OT_NONE
            mOutBType = OutType.OT_NONE
        End If

        ' Initialize Gain boxes
        If mInpType = InType.IT_NONE Then
            txtPGain.Visible = False
            txtIGain.Visible = False
            Label5.Visible = False
            Label6.Visible = False
            btnCal.Enabled = False
        Else
            txtPGain.Visible = True
            txtIGain.Visible = True
            Label5.Visible = True
            Label6.Visible = True
            btnCal.Enabled = True
        End If

        ' Rebuilt on every InitForm so that Auto appears only for loops with an input. These item
        ' texts must match the strings compared in UpdateForm and cmbMode_SelectedIndexChanged.
        cmbMode.Items.Clear()
        cmbMode.Items.Add("Off")
        If mInpType <> InType.IT_NONE Then cmbMode.Items.Add("Auto")
        cmbMode.Items.Add("Manual")

        ' Fills the controls right away, so the form does not wait one timer interval before
        ' showing values.
        UpdateForm()

        Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' Copies the loop's current values into the controls. White boxes are overwritten. Pink boxes
    ''' hold an uncommitted edit and are left alone. The read-only fields (present value, output,
    ''' raw input and units) refresh on every call.
    ''' </summary>
    Private Sub UpdateForm()
        Dim nNewMode As ContMode

        Try
            If mLpIndex < 0 Or mLpIndex > TRACES_PER_UNIT - 1 Then Exit Sub

            ' Set before any write, so the TextChanged handlers do not turn refreshed boxes pink
            ' and the mode handler does not send the refreshed mode back to the loop.
            mUpdateFlag = True

            ' Update present value
            txtPV.Text = (goLoops(mUnit, mLpIndex).CurrValue.ToString(strFormat, System.Globalization.CultureInfo.CurrentCulture))

            If txtSP.BackColor = Color.White Then
                txtSP.Text = (goLoops(mUnit, mLpIndex).SetPoint.ToString(strFormat, System.Globalization.CultureInfo.CurrentCulture))
            End If

            ' Update controller output
            txtOU.Text = (goLoops(mUnit, mLpIndex).OutPercent.ToString("F1", System.Globalization.CultureInfo.CurrentCulture))

            ' Display proportional and integral gains
            If txtPGain.BackColor = Color.White Then
                ' Gains always show two decimals whatever the loop's decimal places, so 0.5 shows
                ' as 0.50. The output above always shows one, so 42.37 shows as 42.4.
                txtPGain.Text = (goLoops(mUnit, mLpIndex).PGain.ToString("F2", System.Globalization.CultureInfo.CurrentCulture))
            End If

            If txtIGain.BackColor = Color.White Then
                txtIGain.Text = (goLoops(mUnit, mLpIndex).IGain.ToString("F2", System.Globalization.CultureInfo.CurrentCulture))
            End If


            ' Display high/low setpoint limits
            If txtSPHigh.BackColor = Color.White Then
                txtSPHigh.Text = (goLoops(mUnit, mLpIndex).SPHighLimit.ToString(strFormat, System.Globalization.CultureInfo.CurrentCulture))
            End If

            If txtSPLow.BackColor = Color.White Then
                txtSPLow.Text = (goLoops(mUnit, mLpIndex).SPLowLimit.ToString(strFormat, System.Globalization.CultureInfo.CurrentCulture))
            End If

            ' Raw input shows as a whole number with at least one digit, so 1234.6 becomes 1235
            ' and 0.2 becomes 0.
            txtRawVal.Text = Format(goLoops(mUnit, mLpIndex).RawInput, "#####0")
            lblUnits.Text = goLoops(mUnit, mLpIndex).Units


            ' Skipped while the list is open, so the user's choice is not replaced in the middle
            ' of selecting.
            If mDropDownFlag = False Then
                ' Display control mode
                nNewMode = goLoops(mUnit, mLpIndex).ControlMode
                ' A mode other than these three leaves the current selection as it is.
                If nNewMode = ContMode.CM_OFF Then
                    cmbMode.SelectedItem = "Off"
                ElseIf nNewMode = ContMode.CM_AUTO Then
                    cmbMode.SelectedItem = "Auto"
                ElseIf nNewMode = ContMode.CM_MANUAL Then
                    cmbMode.SelectedItem = "Manual"
                End If
            End If

            mUpdateFlag = False

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each tick is one refresh. The timer is off while the form is closing and while the
    ''' configuration dialog is open.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        UpdateForm()
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If txtSP.BackColor = Color.Pink Then
            If Not IsNumeric(txtSP.Text) Then
                MsgBox("The setpoint value must be numeric.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog IO Module")
                Exit Sub
            Else
                ChangeSetPoint(mUnit, mLpIndex, CType(txtSP.Text, Single))
                txtSP.BackColor = Color.White
            End If
        End If

        If txtPGain.BackColor = Color.Pink Then
            If Not IsNumeric(txtPGain.Text) Then
                MsgBox("The P Gain value must be numeric.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog IO Module")
                Exit Sub
            Else
                ChangePGain(mUnit, mLpIndex, CType(txtPGain.Text, Single))
                txtPGain.BackColor = Color.White
            End If
        End If

        If txtIGain.BackColor = Color.Pink Then
            If Not IsNumeric(txtIGain.Text) Then
                MsgBox("The I Gain value must be numeric.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog IO Module")
                Exit Sub
            Else
                ChangeIGain(mUnit, mLpIndex, CType(txtIGain.Text, Single))
                txtIGain.BackColor = Color.White
            End If
        End If

        If txtSPHigh.BackColor = Color.Pink Then
            If Not IsNumeric(txtSPHigh.Text) Then
                MsgBox("The SP High Limit value must be numeric.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog IO Module")
                Exit Sub
            Else
                ChangeSetHighLimit(mUnit, mLpIndex, CType(txtSPHigh.Text, Single))
                txtSPHigh.BackColor = Color.White
            End If
        End If

        If txtSPLow.BackColor = Color.Pink Then
            If Not IsNumeric(txtSPLow.Text) Then
                MsgBox("The SP Low Limit value must be numeric.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog IO Module")
                Exit Sub
            Else
                ChangeSetLowLimit(mUnit, mLpIndex, CType(txtSPLow.Text, Single))
                txtSPLow.BackColor = Color.White
            End If
        End If

        If cmbMode.BackColor = Color.Pink Then
            Dim NewMode As Integer
            If cmbMode.SelectedItem = "Off" Then
                NewMode = 0
            ElseIf cmbMode.SelectedItem = "Manual" Then
                NewMode = 2
            ElseIf cmbMode.SelectedItem = "Auto" Then
                NewMode = 1
            End If
            ChangeControlMode(mUnit, mLpIndex, NewMode)
            cmbMode.BackColor = Color.White
        End If

    End Sub

    ''' <summary>
    ''' Enter commits a pending setpoint edit. On non-numeric text a message is shown and the box
    ''' stays pink, so the refresh keeps the user's text for correction.
    ''' </summary>
    Private Sub txtSP_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSP.KeyPress

        If e.KeyChar = Chr(13) And txtSP.BackColor = Color.Pink Then
            If Not IsNumeric(txtSP.Text) Then
                MsgBox("Setpoint must be a numeric value.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                Exit Sub
            Else
                ChangeSetPoint(mUnit, mLpIndex, CType(txtSP.Text, Single))
                txtSP.BackColor = Color.White
            End If
        End If

    End Sub

    ''' <summary>
    ''' Commits a pending setpoint when focus leaves the box. On non-numeric text, focus is set back
    ''' to the box so the user can correct it.
    ''' </summary>
    Private Sub txtSP_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSP.LostFocus

        If txtSP.BackColor = Color.Pink Then
            If Not IsNumeric(txtSP.Text) Then
                MsgBox("Setpoint must be a numeric value.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                txtSP.Focus()
                Exit Sub
            Else
                ChangeSetPoint(mUnit, mLpIndex, CType(txtSP.Text, Single))
                txtSP.BackColor = Color.White
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any user change marks the box pink, which stops UpdateForm from overwriting it until the
    ''' value is committed and the box turns white.
    ''' </summary>
    Private Sub txtSP_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSP.TextChanged
        If mUpdateFlag = True Then Exit Sub
        txtSP.BackColor = Color.Pink
    End Sub

    ''' <summary>
    ''' This flag and the DropDownClosed handler below bracket the time the list is open. UpdateForm
    ''' checks the flag before it sets the selection.
    ''' </summary>
    Private Sub cmbMode_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMode.DropDown
        mDropDownFlag = True
    End Sub

    Private Sub cmbMode_DropDownClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMode.DropDownClosed
        mDropDownFlag = False
    End Sub

    ''' <summary>
    ''' Sends a mode the user picked straight to the loop, without waiting for Enter or focus loss.
    ''' The codes are Off 0, Auto 1 and Manual 2. If no item matches, NewMode keeps its default 0,
    ''' which is the Off code.
    ''' </summary>
    Private Sub cmbMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMode.SelectedIndexChanged
        Dim NewMode As Integer

        ' Ignore change if forcing change on updates
        If mUpdateFlag = True Then Exit Sub
        If cmbMode.SelectedItem = "Off" Then
            NewMode = 0
        ElseIf cmbMode.SelectedItem = "Manual" Then
            NewMode = 2
        ElseIf cmbMode.SelectedItem = "Auto" Then
            NewMode = 1
        End If
        ChangeControlMode(mUnit, mLpIndex, NewMode)

    End Sub

    ''' <summary>
    ''' Same commit pattern as the setpoint, for the proportional gain. Enter sends a numeric pink
    ''' value and turns the box white.
    ''' </summary>
    Private Sub txtPGain_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPGain.KeyPress

        If e.KeyChar = Chr(13) And txtPGain.BackColor = Color.Pink Then
            If Not IsNumeric(txtPGain.Text) Then
                MsgBox("P Gain must be a numeric value.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                Exit Sub
            Else
                ChangePGain(mUnit, mLpIndex, CType(txtPGain.Text, Single))
                txtPGain.BackColor = Color.White
            End If
        End If

    End Sub

    ''' <summary>
    ''' Commits the proportional gain on focus loss. Non-numeric text keeps focus in the box.
    ''' </summary>
    Private Sub txtPGain_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPGain.LostFocus
        If txtPGain.BackColor = Color.Pink Then
            If Not IsNumeric(txtPGain.Text) Then
                MsgBox("P Gain must be a numeric value.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                txtPGain.Focus()
                Exit Sub
            Else
                ChangePGain(mUnit, mLpIndex, CType(txtPGain.Text, Single))
                txtPGain.BackColor = Color.White
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks the P gain box as edited, unless the change came from UpdateForm.
    ''' </summary>
    Private Sub txtPGain_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPGain.TextChanged
        If mUpdateFlag = True Then Exit Sub
        txtPGain.BackColor = Color.Pink
    End Sub

    ''' <summary>
    ''' Same pattern for the integral gain: Enter or leaving the box commits, and TextChanged marks
    ''' the box pink.
    ''' </summary>
    Private Sub txtIGain_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIGain.KeyPress

        If e.KeyChar = Chr(13) And txtIGain.BackColor = Color.Pink Then
            If Not IsNumeric(txtIGain.Text) Then
                MsgBox("I Gain must be a numeric value.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                Exit Sub
            Else
                ChangeIGain(mUnit, mLpIndex, CType(txtIGain.Text, Single))
                txtIGain.BackColor = Color.White
            End If
        End If
    End Sub

    Private Sub txtIGain_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIGain.LostFocus
        If txtIGain.BackColor = Color.Pink Then
            If Not IsNumeric(txtIGain.Text) Then
                MsgBox("I Gain must be a numeric value.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                txtIGain.Focus()
                Exit Sub
            Else
                ChangeIGain(mUnit, mLpIndex, CType(txtIGain.Text, Single))
                txtIGain.BackColor = Color.White
            End If
        End If
    End Sub

    Private Sub txtIGain_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIGain.TextChanged
        If mUpdateFlag = True Then Exit Sub
        txtIGain.BackColor = Color.Pink
    End Sub

    ''' <summary>
    ''' Same pattern for the setpoint high limit, shown with the loop's decimal format.
    ''' </summary>
    Private Sub txtSPHigh_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSPHigh.KeyPress

        If e.KeyChar = Chr(13) And txtSPHigh.BackColor = Color.Pink Then
            If Not IsNumeric(txtSPHigh.Text) Then
                MsgBox("SP High Limit must be a numeric value.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                Exit Sub
            Else
                ChangeSetHighLimit(mUnit, mLpIndex, CType(txtSPHigh.Text, Single))
                txtSPHigh.BackColor = Color.White
            End If
        End If
    End Sub

    Private Sub txtSPHigh_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSPHigh.LostFocus
        If txtSPHigh.BackColor = Color.Pink Then
            If Not IsNumeric(txtSPHigh.Text) Then
                MsgBox("SP High Limit must be a numeric value.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                txtSPHigh.Focus()
                Exit Sub
            Else
                ChangeSetHighLimit(mUnit, mLpIndex, CType(txtSPHigh.Text, Single))
                txtSPHigh.BackColor = Color.White
            End If
        End If
    End Sub

    Private Sub txtSPHigh_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSPHigh.TextChanged
        If mUpdateFlag = True Then Exit Sub
        txtSPHigh.BackColor = Color.Pink
    End Sub

    ''' <summary>
    ''' Same pattern for the setpoint low limit, shown with the loop's decimal format.
    ''' </summary>
    Private Sub txtSPLow_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSPLow.KeyPress

        If e.KeyChar = Chr(13) And txtSPLow.BackColor = Color.Pink Then
            If Not IsNumeric(txtSPLow.Text) Then
                MsgBox("SP Low Limit must be a numeric value.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                Exit Sub
            Else
                ChangeSetLowLimit(mUnit, mLpIndex, CType(txtSPLow.Text, Single))
                txtSPLow.BackColor = Color.White
            End If
        End If
    End Sub

    Private Sub txtSPLow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSPLow.LostFocus
        If txtSPLow.BackColor = Color.Pink Then
            If Not IsNumeric(txtSPLow.Text) Then
                MsgBox("SP Low Limit must be a numeric value.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                txtSPLow.Focus()
                Exit Sub
            Else
                ChangeSetLowLimit(mUnit, mLpIndex, CType(txtSPLow.Text, Single))
                txtSPLow.BackColor = Color.White
            End If
        End If
    End Sub

    Private Sub txtSPLow_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSPLow.TextChanged
        If mUpdateFlag = True Then Exit Sub
        txtSPLow.BackColor = Color.Pink
    End Sub

    ''' <summary>
    ''' Opens calibration for the same unit and loop. The button is enabled only when the loop has
    ''' an input type, as set in InitForm.
    ''' </summary>
    Private Sub btnCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCal.Click
        Dim LoopCalib As New frmCalib(mUnit, mLpIndex)
        LoopCalib.ShowDialog()
        LoopCalib.Dispose()
        LoopCalib = Nothing
    End Sub

End Class
