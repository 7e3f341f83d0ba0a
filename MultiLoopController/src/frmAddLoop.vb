' Edits one loop slot of goLoops for a controller unit, either setting up a new loop or changing
' an existing one. Load reads the slot and checks the matching type button, and that button's
' CheckedChanged handler rebuilds the input and output lists from the unit's hardware modules,
' listing only devices that are free or already held by this loop. btnAdd_Click checks the name
' and the device choice, turns the chosen list text back into a module and device index, and
' writes the settings through the unqualified Change* and SaveDBValue helpers. The list labels
' built by the setup methods and the parsing in btnAdd_Click must stay in step, because the label
' is the only carrier of the device number.
Imports MultiLoopController.RalmeVo

''' <summary>
''' Dialog for the loop slot goLoops(UnitNum, LoopNum). Set both properties before the form is first
''' shown, because Load indexes goLoops with them. Every exit closes the dialog; a form shown with
''' ShowDialog is hidden, not disposed, so the instance stays alive and Load runs only on its first
''' Show.
''' </summary>
Public Class frmAddLoop
    ''' <summary>
    ''' Slot index into goLoops for this unit; btnRmv_Click sets it to -1 once the loop has been
    ''' removed.
    ''' </summary>
    Private m_Loop As Integer
    Private m_Unit As Integer
    ''' <summary>
    ''' True once Load finds a loop in the slot. It turns btnAdd into Save, keeps stored values in
    ''' place of defaults, and is the only gate btnRmv_Click checks before removing.
    ''' </summary>
    Private m_EditFlag As Boolean = False
    Private m_WasPump As Boolean = False

    Private ListItems() As String
    Private ParamNums() As Integer
    Public Property LoopNum() As Integer
        Get
            LoopNum = m_Loop
        End Get
        Set(ByVal value As Integer)
            m_Loop = value
        End Set
    End Property

    Public Property UnitNum() As Integer
        Get
            UnitNum = m_Unit
        End Get
        Set(ByVal value As Integer)
            m_Unit = value
        End Set
    End Property

    ''' <summary>
    ''' Setting a type button's Checked here raises its CheckedChanged handler at once, so the setup
    ''' method for the stored type runs before m_EditFlag is set below. Any defaults that method
    ''' writes into the text boxes are then overwritten by the stored values in the edit branch.
    ''' </summary>
    Private Sub frmAddLoop_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim LpType As B310CTRL.clsB310Loop.LpType


        ' The five formats sit at index 0 to 4, matching the number of decimal places.
        ' DecimalPlaces is used directly as SelectedIndex on edit, and SelectedIndex is saved as
        ' DecimalPlaces by btnAdd_Click; for example, index 2 is "##0.00", two places.
        cmbFormat.Items.Clear()
        cmbFormat.Items.Add("####0")
        cmbFormat.Items.Add("###0.0")
        cmbFormat.Items.Add("##0.00")
        cmbFormat.Items.Add("#0.000")
        cmbFormat.Items.Add("0.0000")


        ' A LoopType of -1, which is tested below as the empty slot, matches none of these
        ' branches, so this code checks no type button for a new loop.
        LpType = goLoops(m_Unit, m_Loop).LoopType
        If LpType = B310CTRL.clsB310Loop.LpType.LT_ANALOG Then
            optAnalog.Checked = True
            ' A stored voltage output selects 0-5 V; any other output type falls to 4-20 mA.
            If goLoops(m_Unit, m_Loop).OutputTypeA = B310CTRL.clsB310Loop.OutType.OT_ANALOG_V Then
                opt5V.Checked = True
            Else
                opt420.Checked = True
            End If

        ElseIf LpType = B310CTRL.clsB310Loop.LpType.LT_VSPUMP Then
            ' Both pump buttons map to LT_VSPUMP and are told apart only by the stored
            ' OutputTypeA.
            If goLoops(m_Unit, m_Loop).OutputTypeA = B310CTRL.clsB310Loop.OutType.OT_ANALOG_V Then
                optVS05.Checked = True
            Else
                optVS420.Checked = True
            End If
        ElseIf LpType = B310CTRL.clsB310Loop.LpType.LT_PH Then
            optPH.Checked = True
        ElseIf LpType = B310CTRL.clsB310Loop.LpType.LT_DO Then
            optDO.Checked = True
        End If

        ' Any type other than -1 counts as an existing loop, including types that none of the
        ' branches above recognise.
        If LpType <> -1 Then
            m_EditFlag = True
            Me.Text = "Edit Loop Configuration"
            btnAdd.Text = "Save"
            txtLpName.Text = goLoops(m_Unit, m_Loop).LpName
            txtLpName.BackColor = Color.LightGray
            ' The name cannot be changed once a loop exists, and btnAdd_Click writes it back
            ' unchanged through ChangeLoopName.
            txtLpName.ReadOnly = True
            txtUnits.Text = goLoops(m_Unit, m_Loop).Units
            txtPGain.Text = Format(goLoops(m_Unit, m_Loop).PGain, "##0.00")
            txtIGain.Text = Format(goLoops(m_Unit, m_Loop).IGain, "##0.00")
            txtNorm.Text = Format(goLoops(m_Unit, m_Loop).NormConst, "###0.00")

            ' The set-point limits are turned into text with no format, unlike the gains and
            ' NormConst above.
            txtSPHigh.Text = goLoops(m_Unit, m_Loop).SPHighLimit
            txtSPLow.Text = goLoops(m_Unit, m_Loop).SPLowLimit
            ' DecimalPlaces must be 0 to 4. A larger value is outside the five-entry list and
            ' makes SelectedIndex throw. This also replaces the index the type setup method chose
            ' a moment earlier.
            cmbFormat.SelectedIndex = goLoops(m_Unit, m_Loop).DecimalPlaces


        Else
            Me.Text = "Add New Loop"
            btnAdd.Text = "Add Loop"
            txtLpName.Text = ""
            txtLpName.BackColor = Color.White
            txtLpName.ReadOnly = False
            ' Defaults for a new loop; the type setup methods may overwrite some of these when the
            ' user picks a type.
            txtUnits.Text = "%"
            txtPGain.Text = "1"
            txtIGain.Text = "0.1"
            txtNorm.Text = "100"
            txtSPHigh.Text = "100"
            txtSPLow.Text = "0"
            cmbFormat.SelectedIndex = 1

            ' Hidden for a new loop; btnRmv_Click still repeats the m_EditFlag check.
            btnRmv.Visible = False
        End If

    End Sub


    ''' <summary>
    ''' Rebuilds both device lists for an analog loop. It does nothing unless optAnalog is checked,
    ''' because CheckedChanged also fires on the button that is losing its check.
    ''' </summary>
    Private Sub SetupAnalogLoop()
        Dim objController As B310CTRL.clsB310Controller
        Dim objHdw As B310CTRL.clsB310HdwModule
        If optAnalog.Checked = True Then

            cmbInDev.Visible = True
            cmbOutDev.Visible = True
            Label3.Visible = True
            cmbInDev.Enabled = True
            cmbOutDev.Enabled = True

            ' Each list starts with "None" at index 0. FillAnalogDevices relies on this: it treats
            ' SelectedIndex > 0 as a real device and falls back to index 0.
            cmbInDev.Items.Clear()
            cmbOutDev.Items.Clear()
            cmbInDev.Items.Add("None")
            cmbOutDev.Items.Add("None")


            ' The controller is indexed by unit; if it is missing, both lists keep only "None".
            objController = RalmeVo.Globals.objController(m_Unit)

            cmbFormat.SelectedIndex = 1
            If Not objController Is Nothing Then
                ' Modules 5 and 7 are scanned in that order, so module 5 devices are listed first.
                objHdw = objController.HdwModules(5)
                If objHdw.Active() = True Then
                    Call FillAnalogDevices(objHdw)
                End If


                objHdw = objController.HdwModules(7)

                If objHdw.Active() = True Then
                    Call FillAnalogDevices(objHdw)
                End If

            End If

            ' Defaults are written only for a new loop and only while GroupBox2 is hidden. The two
            ' pump setups hide it, so a new loop switched over from a pump type gets analog
            ' defaults again.
            If Not GroupBox2.Visible And Not m_EditFlag Then
                txtSPLow.Text = "0.0"
                txtSPHigh.Text = "100.0"
                txtPGain.Text = "1"
                txtIGain.Text = "0.1"
                txtNorm.Text = "100.0"
            End If

            ' Runs after the lists are filled, so the gain fields follow the input that
            ' FillAnalogDevices selected.
            Call SetupIPType()

        End If
    End Sub

    ''' <summary>
    ''' Appends one module's analog inputs and outputs to the lists. It never clears them, so
    ''' SetupAnalogLoop clears first and then calls it once per module. Devices held by another loop
    ''' are left out; a device held by this loop is listed and selected.
    ''' </summary>
    Private Sub FillAnalogDevices(ByVal objHdw As B310CTRL.clsB310HdwModule, Optional ByVal OutOnly As Boolean = False)
        Dim inpDevs() As B310CTRL.clsB310HdwModule.InpDev
        Dim outDevs() As B310CTRL.clsB310HdwModule.OutDev
        Dim MyFlag As Boolean

        If Not objHdw Is Nothing Then
            If objHdw.Active = True Then
                Dim nModOffset, I As Integer


                ' The label numbering depends on the module's ModID, not on the slot it was read
                ' from. A ModID that is a multiple of 16 numbers from 1; any other ModID numbers
                ' from 8.
                If objHdw.ModID Mod 16 = 0 Then
                    nModOffset = 0 'Use I/O Modules
                Else
                    nModOffset = 7 'Use 0-5 V Modules
                End If

                If Not OutOnly Then
                    inpDevs = objHdw.GetInputDevices
                    ' MyFlag starts True when the list already has a real device selected. This
                    ' stops the second module's call from resetting a selection made during the
                    ' first call back to "None".
                    If cmbInDev.SelectedIndex > 0 Then
                        MyFlag = True
                    Else
                        MyFlag = False
                    End If

                    ' Index 3 is skipped, and indices from 4 on drop the +1, so the labels stay
                    ' contiguous. With offset 0, indices 0, 1, 2, 4 become In 1, 2, 3, 4; with
                    ' offset 7 they become In 8, 9, 10, 11. btnAdd_Click reverses this: n-1, then
                    ' minus 7 if 7 or more, then plus 1 if 3 or more.
                    For I = 0 To UBound(inpDevs)
                        If Not I = 3 Then
                            ' An LpAssgn of -1 marks a free device.
                            If inpDevs(I).LpAssgn = -1 Then
                                'Loop is unassigned and can be assigned
                                If I < 4 Then
                                    cmbInDev.Items.Add("Analog In " & CStr(I + 1 + nModOffset))
                                Else
                                    cmbInDev.Items.Add("Analog In " & CStr(I + nModOffset))
                                End If
                            ElseIf goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_ANALOG AndAlso inpDevs(I).LpAssgn = goLoops(m_Unit, m_Loop).LpNumber Then
                                'This loop is already assigned the input on this module, it is available.
                                If I < 4 Then
                                    ' A device is taken back only when the slot is already an
                                    ' analog loop and the device's LpAssgn equals the slot's
                                    ' LpNumber.
                                    cmbInDev.Items.Add("Analog In " & CStr(I + 1 + nModOffset))
                                    cmbInDev.SelectedItem = "Analog In " & CStr(I + 1 + nModOffset)
                                Else
                                    cmbInDev.Items.Add("Analog In " & CStr(I + nModOffset))
                                    cmbInDev.SelectedItem = "Analog In " & CStr(I + nModOffset)
                                End If
                                MyFlag = True

                            End If
                        End If
                    Next

                    ' If no device of this loop was found in this call or an earlier one, "None"
                    ' is selected and units go back to "%", matching what SetupIPType shows when
                    ' there is no input.
                    If cmbInDev.Items.Count > 0 And MyFlag = False Then
                        cmbInDev.SelectedIndex = 0
                        txtUnits.Text = "%"
                    End If

                End If
                ' Outputs are filled whether or not OutOnly is set; OutOnly only skips the input
                ' list.
                outDevs = objHdw.GetOutputDevices

                ' Uses the same seeding as the inputs, so an output chosen during the module 5
                ' call is kept through the module 7 call.
                If cmbOutDev.SelectedIndex > 0 Then
                    MyFlag = True
                Else
                    MyFlag = False
                End If
                For I = 0 To UBound(outDevs)
                    If Not I = 3 Then
                        If outDevs(I).LpAssgn = -1 Then
                            'Loop is unassigned and can be assigned
                            If I < 4 Then
                                cmbOutDev.Items.Add("Analog Out " & CStr(I + 1 + nModOffset))
                            Else
                                ' Outputs from index 4 carry the " (0-5V)" suffix.
                                ' cmbOutDev_SelectedValueChanged tests for that suffix to hide the
                                ' current choice, and btnAdd_Click forces a voltage output for
                                ' device index 4 and above.
                                cmbOutDev.Items.Add("Analog Out " & CStr(I + nModOffset) & " (0-5V)")
                            End If
                        ElseIf (goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_ANALOG Or goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_VSPUMP) AndAlso (outDevs(I).LpAssgn = goLoops(m_Unit, m_Loop).LpNumber) Then
                            'This loop is already assigned the analog io loop on this module, it is available.
                            If I < 4 Then
                                ' Outputs are taken back by both analog and pump loops, so a pump
                                ' loop changed to analog still sees its own output listed.
                                cmbOutDev.Items.Add("Analog Out " & CStr(I + 1 + nModOffset))
                                cmbOutDev.SelectedItem = "Analog Out " & CStr(I + 1 + nModOffset)
                            Else
                                cmbOutDev.Items.Add("Analog Out " & CStr(I + nModOffset) & " (0-5V)")
                                cmbOutDev.SelectedItem = "Analog Out " & CStr(I + nModOffset) & " (0-5V)"
                            End If
                            MyFlag = True
                        End If
                    End If
                Next
                ' If nothing of this loop's was found, the selection falls back to "None".
                If cmbOutDev.Items.Count > 0 And MyFlag = False Then cmbOutDev.SelectedIndex = 0

            End If

        End If
    End Sub
    ''' <summary>
    ''' Lists only outputs 0 to 2 of modules 5 and 7 for a 4-20 mA pump. The input list holds just
    ''' "None", selected and hidden, and the output list has no "None" entry, so index 0 is the
    ''' first free output.
    ''' </summary>
    Private Sub Setup420PumpLoop()
        Dim objController As B310CTRL.clsB310Controller
        Dim objHdw As B310CTRL.clsB310HdwModule
        Dim outDevs() As B310CTRL.clsB310HdwModule.OutDev
        Dim MyFlag As Boolean

        If optVS420.Checked = True Then

            cmbInDev.Items.Clear()
            cmbInDev.Items.Add("None")
            cmbInDev.SelectedIndex = 0
            cmbInDev.Enabled = True
            cmbInDev.Visible = False
            Label3.Visible = False


            ' Without a "None" entry, every label here yields a number through btnAdd_Click's
            ' Mid(text, 11, 3); for example, "Analog Out 1 (4-20mA)" gives " 1 ".
            cmbOutDev.Items.Clear()

            cmbFormat.SelectedIndex = 1

            objController = RalmeVo.Globals.objController(m_Unit)

            If Not objController Is Nothing Then
                objHdw = objController.HdwModules(5)

                If Not objHdw Is Nothing Then
                    If objHdw.Active() = True Then
                        ' GetOutputDevices must return at least three entries, because indices 0
                        ' to 2 are read directly.
                        outDevs = objHdw.GetOutputDevices
                        MyFlag = False
                        'Fill Module 5 Outputs 1-3
                        For I As Integer = 0 To 2
                            If outDevs(I).LpAssgn = -1 Then
                                'Loop is unassigned and can be assigned
                                cmbOutDev.Items.Add("Analog Out " & I + 1 & " (4-20mA)")
                            ElseIf (goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_ANALOG Or goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_VSPUMP) AndAlso (outDevs(I).LpAssgn = goLoops(m_Unit, m_Loop).LpNumber) Then
                                'This loop is already assigned the VS pump loop on this module, it is available.
                                cmbOutDev.Items.Add("Analog Out " & I + 1 & " (4-20mA)")
                                ' "Analog Out 3 (4-20mA)" is parsed by btnAdd_Click into 3, then
                                ' 2, giving module 5, index 2.
                                cmbOutDev.SelectedItem = "Analog Out " & I + 1 & " (4-20mA)"
                                MyFlag = True
                            End If
                        Next
                    End If

                End If
                objHdw = Nothing
                ' Module 7 outputs are named 8 to 10 with no suffix; btnAdd_Click maps "Analog Out
                ' 9" to 8, giving module 7, index 1.
                objHdw = objController.HdwModules(7)

                'Fill Module 7 Outputs
                If Not objHdw Is Nothing Then
                    If objHdw.Active() = True Then
                        outDevs = objHdw.GetOutputDevices
                        For I As Integer = 0 To 2
                            If outDevs(I).LpAssgn = -1 Then
                                'Loop is unassigned and can be assigned
                                cmbOutDev.Items.Add("Analog Out " & (I + 8))
                            ElseIf (goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_ANALOG Or goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_VSPUMP) AndAlso (outDevs(I).LpAssgn = goLoops(m_Unit, m_Loop).LpNumber) Then
                                'This loop is already assigned the VS pump loop on this module, it is available.
                                cmbOutDev.Items.Add("Analog Out " & (I + 8))
                                cmbOutDev.SelectedItem = "Analog Out " & (I + 8)

                                MyFlag = True
                            End If
                        Next
                    End If
                    ' This sits inside the module 7 branch, so the fallback to the first listed
                    ' output runs only when module 7 exists. MyFlag still carries any module 5
                    ' match from above.
                    If cmbOutDev.Items.Count > 0 And MyFlag = False Then cmbOutDev.SelectedIndex = 0
                End If
            End If
            ' Units are fixed at "%", which btnAdd_Click also writes for pump loops. GroupBox2 is
            ' hidden, and SetupAnalogLoop tests that to decide whether to reset defaults.
            txtUnits.ReadOnly = True
            txtUnits.Text = "%"
            txtUnits.BackColor = Color.LightGray
            GroupBox2.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Lists the outputs of modules 5 and 7 for a 0-5 V pump, numbered with fixed offsets rather
    ''' than by ModID. Module 5 gives Out 1 to 3, and from index 4 on "Out n (0-5V)" with n equal to
    ''' the index. Module 7 gives Out 8 to 10, and from index 4 on index+7, so its index 4 is
    ''' "Analog Out 11 (0-5V)".
    ''' </summary>
    Private Sub SetupVSPumpLoop()
        Dim objController As B310CTRL.clsB310Controller
        Dim objHdw As B310CTRL.clsB310HdwModule
        Dim outDevs() As B310CTRL.clsB310HdwModule.OutDev
        Dim MyFlag As Boolean


        If optVS05.Checked = True Then


            ' As for the 4-20 mA pump, the input list holds only "None" and is hidden.
            cmbInDev.Items.Clear()
            cmbInDev.Items.Add("None")
            cmbInDev.SelectedIndex = 0
            cmbInDev.Enabled = True
            cmbInDev.Visible = False
            Label3.Visible = False

            ' There is no "None" entry, and this method makes no fallback selection, so when this
            ' loop held no listed output the user has to pick one.
            cmbOutDev.Items.Clear()
            cmbFormat.SelectedIndex = 1

            objController = RalmeVo.Globals.objController(m_Unit)

            If Not objController Is Nothing Then
                objHdw = objController.HdwModules(5)
                If Not objHdw Is Nothing Then
                    outDevs = objHdw.GetOutputDevices
                    If objHdw.Active() = True Then
                        outDevs = objHdw.GetOutputDevices
                        MyFlag = False
                        ' Index 3 is skipped, as in FillAnalogDevices; btnAdd_Click maps "Analog
                        ' Out 5 (0-5V)" to 4, giving module 5, index 5.
                        For I As Integer = 0 To UBound(outDevs)
                            If Not I = 3 Then
                                If outDevs(I).LpAssgn = -1 Then
                                    'Loop is unassigned and can be assigned
                                    If I < 4 Then
                                        cmbOutDev.Items.Add("Analog Out " & I + 1)
                                    Else
                                        cmbOutDev.Items.Add("Analog Out " & I & " (0-5V)")
                                    End If
                                ElseIf (goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_ANALOG Or goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_VSPUMP) AndAlso (outDevs(I).LpAssgn = goLoops(m_Unit, m_Loop).LpNumber) Then
                                    'This loop is already assigned the VS pump loop on this module, it is available.
                                    If I < 4 Then
                                        cmbOutDev.Items.Add("Analog Out " & I + 1)
                                        cmbOutDev.SelectedItem = "Analog Out " & I + 1
                                    Else
                                        cmbOutDev.Items.Add("Analog Out " & I & " (0-5V)")
                                        cmbOutDev.SelectedItem = "Analog Out " & I & " (0-5V)"
                                    End If
                                    MyFlag = True
                                End If
                            End If
                        Next
                    End If
                End If
                objHdw = objController.HdwModules(7)
                If Not objHdw Is Nothing Then
                    outDevs = objHdw.GetOutputDevices
                    If objHdw.Active() = True Then
                        outDevs = objHdw.GetOutputDevices
                        MyFlag = False
                        For I As Integer = 0 To UBound(outDevs)
                            If Not I = 3 Then
                                If outDevs(I).LpAssgn = -1 Then
                                    'Loop is unassigned and can be assigned
                                    If I < 4 Then
                                        cmbOutDev.Items.Add("Analog Out " & I + 8)
                                    Else
                                        cmbOutDev.Items.Add("Analog Out " & I + 7 & " (0-5V)")
                                    End If
                                ElseIf (goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_ANALOG Or goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_VSPUMP) AndAlso (outDevs(I).LpAssgn = goLoops(m_Unit, m_Loop).LpNumber) Then
                                    'This loop is already assigned the VS pump loop on this module, it is available.
                                    If I < 4 Then
                                        cmbOutDev.Items.Add("Analog Out " & I + 8)
                                        cmbOutDev.SelectedItem = "Analog Out " & I + 8
                                    Else
                                        cmbOutDev.Items.Add("Analog Out " & I + 7 & " (0-5V)")
                                        cmbOutDev.SelectedItem = "Analog Out " & I + 7 & " (0-5V)"
                                    End If
                                    MyFlag = True
                                End If
                            End If

                        Next
                    End If
                End If
            End If
            txtUnits.ReadOnly = True
            txtUnits.Text = "%"
            txtUnits.BackColor = Color.LightGray
            GroupBox2.Visible = False

        End If
    End Sub
    ''' <summary>
    ''' Removal is refused while more than one OPC connection is counted, and otherwise needs a Yes
    ''' to a prompt whose default button is No.
    ''' </summary>
    Private Sub btnRmv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRmv.Click
        Dim result As MsgBoxResult

        If m_EditFlag = False Then
            MsgBox("The loop has not been added yet.", vbOKOnly)
        Else
            If Not OPCConn Is Nothing Then
                ' A count of 1 does not block removal; only more than one does.
                If OPCConn.ConnCount > 1 Then
                    result = MsgBox("There are one or more OPC clients connected.  All clients must be disconnected before removing Loops.", vbOKOnly, "QUAVOVEX Analog Input/Output Module")
                    Exit Sub
                End If
            End If

            result = MsgBox("Are you sure you want to remove " & goLoops(m_Unit, m_Loop).LpName & "?", vbYesNo Or vbDefaultButton2, "Remove Loop")
            If result = MsgBoxResult.Yes Then
                Me.Refresh()  'Hides message box
                ' Removal runs while m_Loop still holds the slot index; m_Loop is cleared only
                ' afterwards.
                RemoveLoop(m_Unit, m_Loop, True)
                m_Loop = -1  'To prevent double clicks.
                Me.Close()
            End If
        End If
    End Sub

    Private Sub SetupIPType()

        If cmbInDev.SelectedItem = "None" Then
            txtUnits.ReadOnly = True
            txtUnits.Text = "%"
            txtUnits.BackColor = Color.LightGray
            txtPGain.Visible = False
            txtIGain.Visible = False
            txtNorm.Visible = False
        Else
            txtUnits.ReadOnly = False
            txtUnits.BackColor = Color.White
            txtPGain.Visible = True
            txtIGain.Visible = True
            txtNorm.Visible = True

        End If

    End Sub

    ''' <summary>
    ''' CheckedChanged fires both for the button losing the check and for the one gaining it. Each
    ''' setup method tests its own button, so only the newly checked type rebuilds the lists.
    ''' </summary>
    Private Sub optAnalog_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAnalog.CheckedChanged
        Call SetupAnalogLoop()
    End Sub

    Private Sub optVS05_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optVS05.CheckedChanged
        Call SetupVSPumpLoop()
    End Sub

    Private Sub optVS420_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optVS420.CheckedChanged
        Call Setup420PumpLoop()
    End Sub

    Private Sub optDO_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDO.CheckedChanged
        Call SetupDOLoop()
    End Sub

    Private Sub optPH_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPH.CheckedChanged
        Call SetuppHLoop()
    End Sub

    ''' <summary>
    ''' Offers input index 1 of module 1 as "DO In 1" and of module 6 as "DO In 2", while the output
    ''' list is "None" and disabled. btnAdd_Click maps 1 back to module 1 and any other number to
    ''' module 6, with device index 1.
    ''' </summary>
    Private Sub SetupDOLoop()
        Dim objController As B310CTRL.clsB310Controller
        Dim objHdw As B310CTRL.clsB310HdwModule
        Dim inputDevs() As B310CTRL.clsB310HdwModule.InpDev
        Dim MyFlag As Boolean

        If optDO.Checked = True Then
            cmbInDev.Items.Clear()
            ' No "None" is added to the inputs. If both inputs belong to other loops, the list
            ' stays empty and btnAdd_Click rejects the save.
            cmbInDev.SelectedIndex = -1
            cmbInDev.Enabled = True
            cmbInDev.Visible = True
            Label3.Visible = True


            cmbOutDev.Items.Clear()
            cmbOutDev.Items.Clear()
            cmbOutDev.Items.Add("None")
            cmbOutDev.SelectedIndex = 0
            cmbOutDev.Enabled = False
            cmbFormat.SelectedIndex = 1

            objController = RalmeVo.Globals.objController(m_Unit)

            If Not objController Is Nothing Then
                'Get first DO Module
                objHdw = objController.HdwModules(1)
                If Not objHdw Is Nothing Then
                    If objHdw.Active() = True Then
                        inputDevs = objHdw.GetInputDevices
                        MyFlag = False
                        ' Only input index 1 is offered from each module, so GetInputDevices must
                        ' return at least two entries. That input is taken back only if the slot
                        ' is already a DO loop.
                        If inputDevs(1).LpAssgn = -1 Then
                            'Loop is unassigned and can be assigned
                            cmbInDev.Items.Add("DO In " & 1)
                        ElseIf goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_DO AndAlso inputDevs(1).LpAssgn = goLoops(m_Unit, m_Loop).LpNumber Then
                            'This loop is already assigned the DO input on this module, it is available.
                            cmbInDev.Items.Add("DO In " & 1)
                            cmbInDev.SelectedItem = "DO In " & 1
                            MyFlag = True
                        End If
                    End If
                End If
                '2nd Analog Module
                objHdw = objController.HdwModules(6)
                ' Module 6 is the second module checked; its input 1 becomes "DO In 2".
                If Not objHdw Is Nothing Then
                    If objHdw.Active() = True Then
                        inputDevs = objHdw.GetInputDevices
                        If inputDevs(1).LpAssgn = -1 Then
                            'Loop is unassigned and can be assigned
                            cmbInDev.Items.Add("DO In " & 2)
                        ElseIf goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_DO AndAlso inputDevs(1).LpAssgn = goLoops(m_Unit, m_Loop).LpNumber Then
                            'This loop is already assigned the DO input on this module, it is available.
                            cmbInDev.Items.Add("DO In " & 2)
                            cmbInDev.SelectedItem = "DO In " & 2
                            MyFlag = True

                        End If
                    End If
                End If
            End If
            txtUnits.Text = "%DO"  ' No Unit, but 'User % DO' Calibration
            txtUnits.BackColor = Color.LightGray
            ' Runs last, so ReadOnly on the units box and the gain fields follow the input
            ' selected above.
            SetupIPType()
        End If
    End Sub

    ''' <summary>
    ''' Has the same shape as SetupDOLoop but uses input index 0 of modules 1 and 6, labelled "pH In
    ''' 1" and "pH In 2".
    ''' </summary>
    Private Sub SetuppHLoop()
        Dim objController As B310CTRL.clsB310Controller
        Dim objHdw As B310CTRL.clsB310HdwModule
        Dim inputDevs() As B310CTRL.clsB310HdwModule.InpDev
        Dim MyFlag As Boolean

        If optPH.Checked = True Then
            cmbInDev.Items.Clear()
            cmbInDev.SelectedIndex = -1
            cmbInDev.Enabled = True
            cmbInDev.Visible = True
            Label3.Visible = True

            cmbOutDev.Items.Clear()
            cmbOutDev.Items.Clear()
            cmbOutDev.Items.Add("None")
            cmbOutDev.SelectedIndex = 0
            cmbOutDev.Enabled = False

            ' Index 2 is "##0.00", two decimal places.
            cmbFormat.SelectedIndex = 2

            objController = RalmeVo.Globals.objController(m_Unit)

            If Not objController Is Nothing Then
                'Get first pH Module
                objHdw = objController.HdwModules(1)
                If Not objHdw Is Nothing Then
                    If objHdw.Active() = True Then
                        inputDevs = objHdw.GetInputDevices
                        MyFlag = False
                        If inputDevs(0).LpAssgn = -1 Then
                            'Loop is unassigned and can be assigned
                            cmbInDev.Items.Add("pH In " & 1)
                        ElseIf goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_PH AndAlso inputDevs(0).LpAssgn = goLoops(m_Unit, m_Loop).LpNumber Then
                            'This loop is already assigned the pH input on this module, it is available.
                            cmbInDev.Items.Add("pH In " & 1)
                            cmbInDev.SelectedItem = "pH In " & 1
                            MyFlag = True

                        End If
                    End If
                End If
                '2nd Analog Module
                objHdw = objController.HdwModules(6)
                If Not objHdw Is Nothing Then
                    If objHdw.Active() = True Then
                        inputDevs = objHdw.GetInputDevices
                        If inputDevs(0).LpAssgn = -1 Then
                            'Loop is unassigned and can be assigned
                            cmbInDev.Items.Add("pH In " & 2)
                        ElseIf goLoops(m_Unit, m_Loop).LoopType = B310CTRL.clsB310Loop.LpType.LT_PH AndAlso inputDevs(0).LpAssgn = goLoops(m_Unit, m_Loop).LpNumber Then
                            'This loop is already assigned the pH input on this module, it is available.
                            cmbInDev.Items.Add("pH In " & 2)
                            cmbInDev.SelectedItem = "pH In " & 2
                            MyFlag = True

                        End If
                    End If
                End If
            End If
            txtUnits.Text = "pH"
            txtUnits.BackColor = Color.LightGray
            ' Defaults for a new loop only: NormConst 14 and set-point limits 2 to 12.
            ' btnAdd_Click reads these boxes back for pH loops.
            If Not m_EditFlag Then
                txtNorm.Text = "14.0"
                txtSPHigh.Text = "12.0"
                txtSPLow.Text = "2"
            End If
            SetupIPType()
        End If
    End Sub

    ''' <summary>
    ''' The name, uniqueness and device checks all run before the first Change* call, so a rejected
    ''' entry leaves the slot as it was. After that, the branch for the checked type writes its
    ''' settings through the helpers, and the dialog closes.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim I As Integer
        Dim AnDevName As String
        Dim VSPumpDev As String
        Dim ModNum As Integer
        Dim modLoopNum As Integer

        ' Only an empty name is rejected; a name of spaces passes this check.
        If txtLpName.Text = "" Then
            MsgBox("You must enter a loop name before adding a loop.", MsgBoxStyle.OkOnly, "Add Loop Error")
            Exit Sub
        End If

        ' Compares case-insensitively against every slot of this unit except the one being edited.
        ' "Tank1" and "TANK1" clash, but saving a loop again under its own name is allowed.
        For I = 0 To TRACES_PER_UNIT - 1
            If UCase(goLoops(m_Unit, I).LpName) = UCase(txtLpName.Text) And Not m_Loop = I Then
                MsgBox("The loop name entered already exists.", MsgBoxStyle.OkOnly, "Add Loop Error")
                Exit Sub
            End If
        Next I

        If optAnalog.Checked Then

            ''''''''''''''''''''
            ' Save Loop Setting
            ''''''''''''''''''''
            AnDevName = cmbInDev.SelectedItem
            ' "Analog In " is ten characters long, so Mid from 10 keeps the leading space and the
            ' number. "Analog In 11" gives " 11", which IsNumeric and CInt accept; "None" stays
            ' non-numeric.
            If AnDevName <> "None" Then
                AnDevName = Mid(AnDevName, 10)
            Else
                ' With no input, units are forced back to "%" before they are saved below.
                txtUnits.Text = "%"
            End If

            VSPumpDev = cmbOutDev.SelectedItem
            If VSPumpDev <> "None" Then
                ' Three characters from position 11 are the space and one or two digits, so "Analog
                ' Out 4 (0-5V)" becomes " 4 " and "Analog Out 10" becomes " 10".
                VSPumpDev = Mid(VSPumpDev, 11, 3)
            End If

            ' At least one of the input and the output must be a real device.
            If Not IsNumeric(VSPumpDev) And Not IsNumeric(AnDevName) Then
                MsgBox("You must select an input device, an output device, or both.", MsgBoxStyle.OkOnly, "Add Loop Error")
                Exit Sub
            End If


            ChangeLoopName(m_Unit, m_Loop, txtLpName.Text, False)

            ChangeLoopType(m_Unit, m_Loop, B310CTRL.clsB310Loop.LpType.LT_ANALOG, False)

            ' "Analog Out 11 (0-5V)" gives 11, then 10, which is 7 or more, so module 7 and 3;
            ' that is 3 or more, so index 4. "Analog Out 2" gives 1, module 5, index 1.
            If IsNumeric(VSPumpDev) Then
                modLoopNum = CInt(VSPumpDev) - 1
                If modLoopNum >= 7 Then
                    ModNum = 7
                    modLoopNum = modLoopNum - 7
                Else
                    ModNum = 5
                End If

                ' Device index 4 and above are the " (0-5V)" outputs and are always voltage. Only
                ' indices 0 to 2 prompt through WarnOutputSetting and follow opt5V or opt420.
                If modLoopNum >= 3 Then
                    modLoopNum = modLoopNum + 1

                    ChangeLoopOutputType(m_Unit, m_Loop, 0, B310CTRL.clsB310Loop.OutType.OT_ANALOG_V, False)
                Else
                    Call WarnOutputSetting()
                    If opt5V.Checked Then
                        ChangeLoopOutputType(m_Unit, m_Loop, 0, B310CTRL.clsB310Loop.OutType.OT_ANALOG_V, False)
                    Else
                        ChangeLoopOutputType(m_Unit, m_Loop, 0, B310CTRL.clsB310Loop.OutType.OT_ANALOG_I, False)
                    End If

                End If

                ' The second output is cleared to type OT_NONE with module and device 255, as in
                ' every branch here that sets an output.
                ChangeLoopOutputType(m_Unit, m_Loop, 1, B310CTRL.clsB310Loop.OutType.OT_NONE, False)

                ChangeLoopOutputModule(m_Unit, m_Loop, 0, ModNum)
                ChangeLoopOutputModule(m_Unit, m_Loop, 1, 255)

                ChangeLoopOutputDevice(m_Unit, m_Loop, 0, modLoopNum)
                ChangeLoopOutputDevice(m_Unit, m_Loop, 1, 255)

                ' For a (0-5V) output, cmbOutDev_SelectedValueChanged has already checked opt5V,
                ' so this assignment agrees with the voltage type set above.
                If opt5V.Checked Then
                    ChangeLoopOutputAssignment(m_Unit, m_Loop, 0, ModNum, modLoopNum, B310CTRL.clsB310Loop.OutType.OT_ANALOG_V, False)
                Else
                    ChangeLoopOutputAssignment(m_Unit, m_Loop, 0, ModNum, modLoopNum, B310CTRL.clsB310Loop.OutType.OT_ANALOG_I, False)
                End If
                ChangeLoopOutputAssignment(m_Unit, m_Loop, 1, 255, 0, B310CTRL.clsB310Loop.OutType.OT_NONE, False)

                ChangeLoopOutputAction(m_Unit, m_Loop, B310CTRL.clsB310Loop.Action.AC_DIRECT)

            Else
                ' With no output selected, both output slots get type OT_NONE and module 255.
                ChangeLoopOutputType(m_Unit, m_Loop, 0, B310CTRL.clsB310Loop.OutType.OT_NONE, False)
                ChangeLoopOutputType(m_Unit, m_Loop, 1, B310CTRL.clsB310Loop.OutType.OT_NONE, False)
                ChangeLoopOutputAssignment(m_Unit, m_Loop, 0, 255, 0, B310CTRL.clsB310Loop.OutType.OT_NONE, False)
                ChangeLoopOutputAssignment(m_Unit, m_Loop, 1, 255, 0, B310CTRL.clsB310Loop.OutType.OT_NONE, False)
            End If

            ' Uses the same number-to-module mapping as the output. The input assignment then
            ' receives the module, the device index and 7.
            If IsNumeric(AnDevName) Then
                modLoopNum = CInt(AnDevName) - 1
                If modLoopNum >= 7 Then
                    ModNum = 7
                    modLoopNum = modLoopNum - 7
                Else
                    ModNum = 5
                End If

                If modLoopNum >= 3 Then
                    modLoopNum = modLoopNum + 1
                End If

                ChangeLoopInputType(m_Unit, m_Loop, B310CTRL.clsB310Loop.InType.IT_ANALOG, False)
                ChangeLoopInputAssignment(m_Unit, m_Loop, ModNum, modLoopNum, 7, False)
            Else
                ChangeLoopInputType(m_Unit, m_Loop, B310CTRL.clsB310Loop.InType.IT_NONE, False)
                ChangeLoopInputAssignment(m_Unit, m_Loop, 255, 0, 0, False)
            End If


            ' Units, format and the calibration flag are written both when adding and when saving.
            ChangeLoopUnits(m_Unit, m_Loop, txtUnits.Text)
            ChangeDecimalPlaces(m_Unit, m_Loop, cmbFormat.SelectedIndex)
            ChangeLpEnableCalibration(m_Unit, m_Loop, 1)

            ' A new analog loop gets fixed limits, gains, NormConst and set point here; this
            ' branch does not read the text boxes for these values.
            If Not m_EditFlag Then
                ChangeLoopActive(m_Unit, m_Loop, 1, True)

                ChangeSetHighLimit(m_Unit, m_Loop, 100)
                ChangeSetLowLimit(m_Unit, m_Loop, 0)
                ChangeDspLowLimit(m_Unit, m_Loop, 0)
                ChangeDspHighLimit(m_Unit, m_Loop, 100)
                ChangeNormConst(m_Unit, m_Loop, 100)
                ChangePGain(m_Unit, m_Loop, 0)
                ChangeIGain(m_Unit, m_Loop, 0)
                ChangeControlMode(m_Unit, m_Loop, 0)
                ChangeCascFrom(m_Unit, m_Loop, -1)

                ChangeSetPoint(m_Unit, m_Loop, 0)
                ChangePumpCalibration(m_Unit, m_Loop, 0)
                ChangePumpTotalTo0(m_Unit, m_Loop, 0)

                ' These values are set directly on the goLoops entry and then persisted by
                ' SaveDBValue, with ZeroStandard stored under the "ZeroOffset" key.
                goLoops(m_Unit, m_Loop).ZeroStandard = 0 'ADC total for zero gas condition()
                goLoops(m_Unit, m_Loop).InputOffset = 500

                ' Must come after ChangeNormConst, because NormConst is read back from goLoops. If
                ' that call stores 100, the gain is 100 / 65536, about 0.001526. The ! makes the
                ' divisor a Single.
                goLoops(m_Unit, m_Loop).CalSpanGain = goLoops(m_Unit, m_Loop).NormConst / 65536!

                SaveDBValue(m_Unit, m_Loop, "CalSpanGain", CStr(goLoops(m_Unit, m_Loop).NormConst / 65536!), False)
                SaveDBValue(m_Unit, m_Loop, "ZeroOffset", CStr(0), False)
                SaveDBValue(m_Unit, m_Loop, "InputOffset", CStr(500), True)

            End If


        ElseIf optVS05.Checked Then
            VSPumpDev = cmbOutDev.SelectedItem
            ' "Analog Out 9" becomes " 9", giving 8, then module 7, index 1. "Analog Out 5 (0-5V)"
            ' becomes " 5 ", giving 4, then module 5, index 5. "Analog Out 11 (0-5V)" becomes " 11".
            VSPumpDev = Mid(VSPumpDev, 11, 3)
            ' Unlike the analog branch, there is no "None" to accept; a non-numeric extract means
            ' no output was chosen.
            If Not IsNumeric(VSPumpDev) Then
                MsgBox("You must select  an output device.", MsgBoxStyle.OkOnly, "Add Loop Error")
                Exit Sub
            End If

            ChangeLoopName(m_Unit, m_Loop, txtLpName.Text, False)

            modLoopNum = CInt(VSPumpDev) - 1

            If modLoopNum >= 7 Then
                ModNum = 7
                modLoopNum = modLoopNum - 7
            Else
                ModNum = 5
            End If

            ChangeLoopType(m_Unit, m_Loop, B310CTRL.clsB310Loop.LpType.LT_VSPUMP, False)

            ' As in the analog branch, index 4 and up is forced to voltage, and only indices 0 to
            ' 2 prompt and read opt5V or opt420. For pump types, cmbOutDev_SelectedValueChanged
            ' keeps opt5V checked, so this path takes the voltage type.
            If modLoopNum >= 3 Then
                modLoopNum = modLoopNum + 1
                ChangeLoopOutputType(m_Unit, m_Loop, 0, B310CTRL.clsB310Loop.OutType.OT_ANALOG_V, False)
            Else
                Call WarnOutputSetting()
                If opt5V.Checked Then
                    ChangeLoopOutputType(m_Unit, m_Loop, 0, B310CTRL.clsB310Loop.OutType.OT_ANALOG_V, False)
                Else
                    ChangeLoopOutputType(m_Unit, m_Loop, 0, B310CTRL.clsB310Loop.OutType.OT_ANALOG_I, False)
                End If
            End If

            ChangeLoopOutputType(m_Unit, m_Loop, 1, B310CTRL.clsB310Loop.OutType.OT_NONE, False)

            ChangeLoopOutputModule(m_Unit, m_Loop, 0, ModNum)
            ChangeLoopOutputModule(m_Unit, m_Loop, 1, 255)
            ChangeLoopOutputDevice(m_Unit, m_Loop, 0, modLoopNum)
            ChangeLoopOutputDevice(m_Unit, m_Loop, 1, 255)
            ChangeLoopOutputAssignment(m_Unit, m_Loop, 0, ModNum, modLoopNum, B310CTRL.clsB310Loop.OutType.OT_ANALOG_V, False)
            ChangeLoopOutputAssignment(m_Unit, m_Loop, 1, 255, 0, B310CTRL.clsB310Loop.OutType.OT_NONE, False)
            ' Pump loops have no input: type IT_NONE and module 255.
            ChangeLoopInputType(m_Unit, m_Loop, B310CTRL.clsB310Loop.InType.IT_NONE, False)
            ChangeLoopInputAssignment(m_Unit, m_Loop, 255, 0, 0, False)


            ChangeLoopOutputAction(m_Unit, m_Loop, B310CTRL.clsB310Loop.Action.AC_DIRECT)
            ChangeDecimalPlaces(m_Unit, m_Loop, cmbFormat.SelectedIndex)
            ' Calibration is off (0) for both pump types and on (1) for the analog, pH and DO
            ' branches.
            ChangeLpEnableCalibration(m_Unit, m_Loop, 0)

            ' A new pump loop starts with control mode 0, limits of 0 to 100, set point 0 and a
            ' CO2 multiplier of 100.
            If Not m_EditFlag Then
                ChangeLoopActive(m_Unit, m_Loop, 1, True)
                ChangeControlMode(m_Unit, m_Loop, 0) ' Manual '= (Prop, Int, Man)
                ChangeCascFrom(m_Unit, m_Loop, -1)
                ChangeLoopUnits(m_Unit, m_Loop, "%")
                ChangeSetLowLimit(m_Unit, m_Loop, 0)
                ChangeSetHighLimit(m_Unit, m_Loop, 100)
                ChangeDspLowLimit(m_Unit, m_Loop, 0)
                ChangeDspHighLimit(m_Unit, m_Loop, 100)
                ChangeSetPoint(m_Unit, m_Loop, 0)
                ChangeCO2Multiplier(m_Unit, m_Loop, 100)
                ChangePumpCalibration(m_Unit, m_Loop, 0)
                ChangePumpTotalTo0(m_Unit, m_Loop, 0)
            End If
        ElseIf optVS420.Checked Then
            VSPumpDev = cmbOutDev.SelectedItem
            ' "Analog Out 3 (4-20mA)" gives " 3 ", then 2, module 5, index 2. "Analog Out 10"
            ' gives 9, module 7, index 2. The outputs listed here are only 0 to 2, so there is no
            ' +1 step.
            VSPumpDev = Mid(VSPumpDev, 11, 3)
            If Not IsNumeric(VSPumpDev) Then
                MsgBox("You must select  an output device.", MsgBoxStyle.OkOnly, "Add Loop Error")
                Exit Sub
            End If
            ' Every output listed for this type is a current output, so WarnOutputSetting is
            ' called without the index test used in the other branches.
            Call WarnOutputSetting()
            ChangeLoopName(m_Unit, m_Loop, txtLpName.Text, False)
            modLoopNum = CInt(VSPumpDev) - 1

            If modLoopNum >= 7 Then
                ModNum = 7
                modLoopNum = modLoopNum - 7
            Else
                ModNum = 5
            End If

            ChangeLoopType(m_Unit, m_Loop, B310CTRL.clsB310Loop.LpType.LT_VSPUMP, False)
            ' The output type is current regardless of opt5V and opt420.
            ChangeLoopOutputType(m_Unit, m_Loop, 0, B310CTRL.clsB310Loop.OutType.OT_ANALOG_I, False)
            ChangeLoopOutputType(m_Unit, m_Loop, 1, B310CTRL.clsB310Loop.OutType.OT_NONE, False)


            ChangeLoopOutputModule(m_Unit, m_Loop, 0, ModNum)
            ChangeLoopOutputModule(m_Unit, m_Loop, 1, 255)
            ChangeLoopOutputDevice(m_Unit, m_Loop, 0, modLoopNum)
            ChangeLoopOutputDevice(m_Unit, m_Loop, 1, 255)
            ChangeLoopOutputAssignment(m_Unit, m_Loop, 0, ModNum, modLoopNum, B310CTRL.clsB310Loop.OutType.OT_ANALOG_I, False)
            ChangeLoopOutputAssignment(m_Unit, m_Loop, 1, 255, 0, B310CTRL.clsB310Loop.OutType.OT_NONE, False)

            ChangeLoopInputType(m_Unit, m_Loop, B310CTRL.clsB310Loop.InType.IT_NONE, False)
            ChangeLoopInputAssignment(m_Unit, m_Loop, 255, 0, 0, False)

            ChangeLoopOutputAction(m_Unit, m_Loop, B310CTRL.clsB310Loop.Action.AC_DIRECT)
            ChangeLpEnableCalibration(m_Unit, m_Loop, 0)


            ChangeLoopUnits(m_Unit, m_Loop, "%")
            ChangeDecimalPlaces(m_Unit, m_Loop, cmbFormat.SelectedIndex)
            If Not m_EditFlag Then
                ChangeLoopActive(m_Unit, m_Loop, 1, True)
                ChangeControlMode(m_Unit, m_Loop, 0) '= (Prop, Int, Man)
                ChangeCascFrom(m_Unit, m_Loop, -1)
                ChangeSetLowLimit(m_Unit, m_Loop, 0)
                ChangeSetHighLimit(m_Unit, m_Loop, 100)
                ChangeDspLowLimit(m_Unit, m_Loop, 0)
                ChangeDspHighLimit(m_Unit, m_Loop, 100)
                ChangeSetPoint(m_Unit, m_Loop, 0)
                ChangeCO2Multiplier(m_Unit, m_Loop, 100)
                ChangePumpCalibration(m_Unit, m_Loop, 0)
                ChangePumpTotalTo0(m_Unit, m_Loop, 0)
            End If


        ElseIf optPH.Checked Then
            AnDevName = cmbInDev.SelectedItem
            If AnDevName <> "None" Then
                ' "pH In " is six characters long, so Mid from 6 gives " 1" or " 2".
                AnDevName = Mid(AnDevName, 6)
            End If

            If Not IsNumeric(AnDevName) Then
                MsgBox("You must select  an input device.", MsgBoxStyle.OkOnly, "Add Loop Error")
                Exit Sub
            End If

            ChangeLoopName(m_Unit, m_Loop, txtLpName.Text, False)

            ' Convert to BioSys Module and array number.

            modLoopNum = CInt(AnDevName)
            ' Label 1 means module 1; any other number means module 6, the second module
            ' SetuppHLoop scans.
            If modLoopNum = 1 Then
                modLoopNum = 1
            Else
                modLoopNum = 6 'Mod# 6 is Module #2.  This should be fixed so if modules are added, it will pick the correct one.
            End If

            ChangeLoopType(m_Unit, m_Loop, B310CTRL.clsB310Loop.LpType.LT_PH, False)

            ' Device index 0 matches the input that SetuppHLoop lists.
            ChangeLoopInputAssignment(m_Unit, m_Loop, modLoopNum, 0, 4, False)

            ChangeControlMode(m_Unit, m_Loop, 0) '= (Prop, Int, Man)
            ChangeCascFrom(m_Unit, m_Loop, -1)
            ChangeLoopUnits(m_Unit, m_Loop, "pH")
            ChangeDecimalPlaces(m_Unit, m_Loop, 2)
            ChangeLoopActive(m_Unit, m_Loop, 1, True)
            ChangeDecimalPlaces(m_Unit, m_Loop, cmbFormat.SelectedIndex)


            ' pH loops get reverse action. The pump branches, and the analog branch when it has an
            ' output, set direct.
            ChangeLoopOutputAction(m_Unit, m_Loop, B310CTRL.clsB310Loop.Action.AC_REVERSE)

            ' Each numeric box falls back to a fixed value when it does not parse, so CSng never
            ' receives bad text; for example, "abc" in txtSPHigh stores 14.
            If Not IsNumeric(txtSPHigh.Text) Then
                ChangeSetHighLimit(m_Unit, m_Loop, 14)
            Else
                ChangeSetHighLimit(m_Unit, m_Loop, CSng(txtSPHigh.Text))
            End If

            If Not IsNumeric(txtSPLow.Text) Then
                ChangeSetLowLimit(m_Unit, m_Loop, 1.0#)
            Else
                ChangeSetLowLimit(m_Unit, m_Loop, CSng(txtSPLow.Text))
            End If

            If Not IsNumeric(txtNorm.Text) Then
                ChangeNormConst(m_Unit, m_Loop, 14)
            Else
                ChangeNormConst(m_Unit, m_Loop, CSng(txtNorm.Text))
            End If

            If Not IsNumeric(txtPGain.Text) Then
                ChangePGain(m_Unit, m_Loop, 0) '=  this is the default value and the user has the option to change it for each loop 
            Else
                ChangePGain(m_Unit, m_Loop, CSng(txtPGain.Text))
            End If
            If Not IsNumeric(txtIGain.Text) Then
                ChangeIGain(m_Unit, m_Loop, 0) '=  this is the default value and the user has the option to change it for each loop 
            Else
                ChangeIGain(m_Unit, m_Loop, CSng(txtIGain.Text))
            End If

            ' The display range of 0 to 14 and set point 0 are written on every save, not only
            ' when adding.
            ChangeDspLowLimit(m_Unit, m_Loop, 0)
            ChangeDspHighLimit(m_Unit, m_Loop, 14)
            ChangeSetPoint(m_Unit, m_Loop, 0)

            ChangeLpEnableCalibration(m_Unit, m_Loop, 1)
            If Not m_EditFlag Then
                ChangePumpCalibration(m_Unit, m_Loop, 0) '= Disabled
                ChangePumpTotalTo0(m_Unit, m_Loop, 0) ' = 0

                ' A new pH loop gets ZeroStandard 7, InputOffset 5100 and a fixed span gain,
                ' persisted the same way as for analog loops.
                goLoops(m_Unit, m_Loop).ZeroStandard = 7 'ADC total for zero gas condition()
                goLoops(m_Unit, m_Loop).InputOffset = 5100

                goLoops(m_Unit, m_Loop).CalSpanGain = 0.001695!

                SaveDBValue(m_Unit, m_Loop, "CalSpanGain", CStr(0.001695), False)
                SaveDBValue(m_Unit, m_Loop, "ZeroOffset", CStr(7), False)
                SaveDBValue(m_Unit, m_Loop, "InputOffset", CStr(5100), True)

            End If

        ElseIf optDO.Checked Then
            ' Mirrors the pH branch: "DO In 1" maps to module 1 and anything else to module 6,
            ' always with device index 1.
            AnDevName = cmbInDev.SelectedItem
            If AnDevName <> "None" Then
                AnDevName = Mid(AnDevName, 6)
            End If

            If Not IsNumeric(AnDevName) Then
                MsgBox("You must select  an input device.", MsgBoxStyle.OkOnly, "Add Loop Error")
                Exit Sub
            End If
            ChangeLoopName(m_Unit, m_Loop, txtLpName.Text, False)

            ' Convert to BioSys Module and array number.

            modLoopNum = CInt(AnDevName)
            If modLoopNum = 1 Then
                modLoopNum = 1
            Else
                modLoopNum = 6
            End If

            ChangeLoopType(m_Unit, m_Loop, B310CTRL.clsB310Loop.LpType.LT_DO, False)
            ChangeLoopInputAssignment(m_Unit, m_Loop, modLoopNum, 1, 5, False)

            ChangeControlMode(m_Unit, m_Loop, 0) '= (Prop, Int, Man)
            ChangeCascFrom(m_Unit, m_Loop, -1)
            ChangeLoopUnits(m_Unit, m_Loop, "%DO")
            ChangeDecimalPlaces(m_Unit, m_Loop, 1)
            ChangeLoopActive(m_Unit, m_Loop, 1, True)
            ChangeDecimalPlaces(m_Unit, m_Loop, cmbFormat.SelectedIndex)


            ' For DO, the limits and NormConst fall back to 100, 0 and 100, and both gains fall
            ' back to 0.
            If Not IsNumeric(txtSPHigh.Text) Then
                ChangeSetHighLimit(m_Unit, m_Loop, 100)
            Else
                ChangeSetHighLimit(m_Unit, m_Loop, CSng(txtSPHigh.Text))
            End If

            If Not IsNumeric(txtSPLow.Text) Then
                ChangeSetLowLimit(m_Unit, m_Loop, 0)
            Else
                ChangeSetLowLimit(m_Unit, m_Loop, CSng(txtSPLow.Text))
            End If

            If Not IsNumeric(txtNorm.Text) Then
                ChangeNormConst(m_Unit, m_Loop, 100)
            Else
                ChangeNormConst(m_Unit, m_Loop, CSng(txtNorm.Text))
            End If

            If Not IsNumeric(txtPGain.Text) Then
                ChangePGain(m_Unit, m_Loop, 0) '=  this is the default value and the user has the option to change it for each DO loop
            Else
                ChangePGain(m_Unit, m_Loop, CSng(txtPGain.Text))
            End If
            If Not IsNumeric(txtIGain.Text) Then
                ChangeIGain(m_Unit, m_Loop, 0) '=  this is the default value and the user has the option to change it for each DO loop
            Else
                ChangeIGain(m_Unit, m_Loop, CSng(txtIGain.Text))
            End If


            ' The display range of 0 to 100 and set point 0 are written on every save.
            ChangeDspLowLimit(m_Unit, m_Loop, 0)
            ChangeDspHighLimit(m_Unit, m_Loop, 100)
            ChangeSetPoint(m_Unit, m_Loop, 0)

            ChangeLpEnableCalibration(m_Unit, m_Loop, 1)

            ' A new DO loop gets ZeroStandard 0, InputOffset 890 and a fixed span gain, persisted
            ' in the same three keys.
            If Not m_EditFlag Then
                ChangePumpCalibration(m_Unit, m_Loop, 0) '= Disabled
                ChangePumpTotalTo0(m_Unit, m_Loop, 0) ' = 0
                goLoops(m_Unit, m_Loop).ZeroStandard = 0 'ADC total for zero gas condition()
                goLoops(m_Unit, m_Loop).InputOffset = 890

                goLoops(m_Unit, m_Loop).CalSpanGain = 0.025!

                SaveDBValue(m_Unit, m_Loop, "CalSpanGain", CStr(0.025), False)
                SaveDBValue(m_Unit, m_Loop, "ZeroOffset", CStr(0), False)
                SaveDBValue(m_Unit, m_Loop, "InputOffset", CStr(890), True)
            End If
        End If

        ' The loop is saved even while clients are connected; this only warns, whereas
        ' btnRmv_Click refuses.
        If Not OPCConn Is Nothing Then
            If OPCConn.ConnCount > 1 Then
                MsgBox("There are one or more OPC clients connected.  New loops will not appear in the OPC clients until they are re-started.", vbOKOnly, "QUAVOVEX Analog Input/Output Module")
            End If
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows frmChkDIPSw before a current-capable output is saved, until the user answers OK once.
    ''' That answer is kept in the registry under HKLM and applies to every later dialog. The value
    ''' is read as text with "True" as the default, so an absent value means warn.
    ''' </summary>
    Private Sub WarnOutputSetting()
        Dim chk As frmChkDIPSw
        Dim oKey As Microsoft.Win32.RegistryKey
        Dim sKeyPath As String
        Dim varTmp As Object
        sKeyPath = "SOFTWARE\\New Bradevo Scientific\\Analog IO Module"

        ' CreateSubKey opens the key for writing and creates it if it is absent; it throws if the
        ' process cannot write to that part of HKLM.
        oKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(sKeyPath)
        varTmp = CStr(oKey.GetValue("Warn Output Setting", "True"))
        ' CBool accepts "True" and "False"; any other stored text throws InvalidCastException.
        If CBool(varTmp) Then
            chk = New frmChkDIPSw
            ' Cancel or closing the prompt leaves the value as it is, so the prompt appears again
            ' next time.
            If chk.ShowDialog() = DialogResult.OK Then
                oKey.SetValue("Warn Output Setting", "False")
            End If
            ' Disposed here because a form shown with ShowDialog is only hidden when it closes.
            chk.Dispose()
        End If
        oKey.Close()
        oKey = Nothing
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub cmbInDev_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbInDev.SelectedIndexChanged
        ' Input changes matter only for analog loops; the DO and pH setups call SetupIPType
        ' themselves.
        If optAnalog.Checked Then Call SetupIPType()
    End Sub

    Private Sub cmbOutDev_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOutDev.SelectedValueChanged
        ' Shows the 5 V / 4-20 mA choice only for an analog loop whose output is neither "None"
        ' nor marked (0-5V), defaulting to 5 V. In every other case the choice is hidden and 5 V
        ' forced, which btnAdd_Click reads as a voltage output. "Analog Out 2" shows the choice;
        ' "Analog Out 4 (0-5V)" hides it.
        If InStr(CStr(cmbOutDev.SelectedItem), "0-5V") < 1 And InStr(CStr(cmbOutDev.SelectedItem), "None") < 1 And optAnalog.Checked Then
            opt5V.Checked = True
            opt5V.Visible = True
            opt420.Visible = True
        Else
            opt5V.Visible = False
            opt420.Visible = False
            opt5V.Checked = True
        End If
    End Sub
End Class
