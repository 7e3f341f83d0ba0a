' Shows live readings and calibration values for one loop, chosen by the unit and loop indexes
' into goLoops, and lets the user send a new zero or span calibration. On every tick, Timer1 calls
' UpdateForm, which refreshes the process value and raw input. It reloads the zero and span boxes
' only while they are white. Typing in either box turns it pink, which pauses its refresh until a
' Set button sends the value and whitens both boxes again. OK and FormClosing stop the timer.
Imports System.Globalization
Imports MultiLoopController.RalmeVo

Public Class frmCalib
    Dim iLoop As Int32
    Dim iUnit As Int32
    ''' <summary>
    ''' Number format for displayed values; it stays "F1" when the loop's DecimalPlaces is not 0
    ''' through 3.
    ''' </summary>
    Dim strFormat As String = "F1"
    Private Sub UpdateForm()

        ' Any exception while reading the loop is swallowed, so a failed refresh leaves the fields
        ' as they were until the next tick.
        Try

            txtPV.Text = goLoops(iUnit, iLoop).CurrValue.ToString(strFormat, System.Globalization.CultureInfo.CurrentCulture)

            If txtZero.BackColor = Color.White Then
                txtZero.Text = goLoops(iUnit, iLoop).ZeroStandard.ToString(strFormat, CultureInfo.CurrentCulture)
                ' Assigning Text raises TextChanged, which turns the box pink; setting it back to
                ' white here keeps refreshing a box the user has not edited.
                txtZero.BackColor = Color.White
            End If
            If txtSpan.BackColor = Color.White Then
                txtSpan.Text = goLoops(iUnit, iLoop).CalSpanGain.ToString(strFormat, CultureInfo.CurrentCulture)
                txtSpan.BackColor = Color.White
            End If

            txtRawVal.Text = goLoops(iUnit, iLoop).RawInput
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Timer1.Enabled = False
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Public Sub New(ByVal UnitNum As Int32, ByVal LoopNum As Int32)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        iLoop = LoopNum
        iUnit = UnitNum

        ' For example, DecimalPlaces 2 gives "F2", so a value of 3.14159 shows as "3.14".
        Select Case goLoops(iUnit, iLoop).DecimalPlaces
            Case 0
                strFormat = "F0"
            Case 1
                strFormat = "F1"
            Case 2
                strFormat = "F2"
            Case 3
                strFormat = "F3"
        End Select

        Me.Text = "Calibrate " & goLoops(iUnit, iLoop).LpName
    End Sub

   
    Private Sub frmCalib_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Timer1.Enabled = False
    End Sub

    Private Sub frmCalib_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        OK_Button.Focus()
        UpdateForm()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        UpdateForm()
    End Sub

    Private Sub txtZero_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtZero.TextChanged
        txtZero.BackColor = Color.Pink
    End Sub

    Private Sub txtSpan_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSpan.TextChanged
        txtSpan.BackColor = Color.Pink
    End Sub

    Private Sub btnSetSpan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetSpan.Click
        If IsNumeric(txtSpan.Text) = False Then
            MsgBox("The set span value must be numeric.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
            Return
        Else
            ' Both boxes go white afterwards, so the next refresh reloads zero and span from the
            ' loop.
            ChangeSpanCalib(iUnit, iLoop, CType(txtSpan.Text, Single))
            txtSpan.BackColor = Color.White
            txtZero.BackColor = Color.White
        End If

    End Sub

    Private Sub btnSetZero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetZero.Click
        If IsNumeric(txtZero.Text) = False Then
            MsgBox("The set zero value must be numeric.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
            Return
        Else
            ChangeZeroCalib(iUnit, iLoop, CType(txtZero.Text, Single))
            txtSpan.BackColor = Color.White
            txtZero.BackColor = Color.White
        End If
    End Sub
End Class
