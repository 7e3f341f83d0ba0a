' Applies operator edits of per-loop tuning, limit, display, calibration and format settings. Each
' Change routine writes the value to the loop object in goLoops, indexed by unit and loop, when
' bHasHdw is set, and then stores it with SaveDBValue under a fixed setting name. Setpoint limits
' are clamped against the opposite limit and loop-type rules, and they act only on active loops
' with hardware. The calibration routines let the loop compute its new span gain, offset and zero
' standard, then save all three; span calibration also mirrors them into the unit's control INI.
' Every routine catches its own exceptions, shows them in a message box and logs them when
' EvLogger exists, rather than passing them to the caller.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Convert
Imports System.Drawing.Printing
Imports B310CTRL
Imports B310CTRL.clsQUAVOVEXEventLogger
Imports Microsoft.Win32

Namespace RalmeVo
Partial Module Module1




#Region "   Logic2----------CODE THAT CHANGES LOOP VALUES---------"


    ''' <summary>
    ''' Sets the integral gain. The loop object is updated only when bHasHdw is set, but the value
    ''' is saved to the database either way, so an edit made without hardware still persists.
    ''' </summary>
    Public Sub ChangeIGain(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)


        ' Setting name under which SaveDBValue stores the value for this unit and loop.
        Const sCaption As String = "IGain"

        Try

            If bHasHdw = True Then
                ' CSng narrows the Double to Single for the loop property, while the database
                ' receives the full Double text from CStr, so the two copies can differ in their
                ' last digits.
                goLoops(iUnit, iLoop).IGain = CSng(fValue)
            End If


            SaveDBValue(iUnit, iLoop, sCaption, CStr(fValue), True)

        Catch oExcept As Exception
            ' The error is reported and logged here and is not rethrown. If the loop write throws,
            ' SaveDBValue is skipped and the caller is not told.
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgIGain")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Same pattern as ChangeIGain, applied to the derivative gain: the hardware write happens only
    ''' with bHasHdw, and the database save always happens.
    ''' </summary>
    Public Sub ChangeDGain(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)


        Const sCaption As String = "DGain"

        Try

            If bHasHdw = True Then
                goLoops(iUnit, iLoop).DGain = CSng(fValue)
            End If

            SaveDBValue(iUnit, iLoop, sCaption, CStr(fValue), True)

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPGain")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Sets the setpoint low limit, but only for an active loop with hardware; otherwise nothing is
    ''' written or saved. The value is first capped at the current high limit, then floored at zero
    ''' for loop types in the non-negative group.
    ''' </summary>
    Public Sub ChangeSetLowLimit(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)


        Const sCaption As String = "SetpointLowLimit"
        Dim fHighLimit As Double

        Try

            ' And does not short-circuit, so goLoops(iUnit, iLoop).Active is read even when
            ' bHasHdw is False; if that read throws, the Catch below handles it.
            If (bHasHdw = True And goLoops(iUnit, iLoop).Active) Then
                Dim iLoopType As Int32
                ' iLoopType is a local working copy used only to pick the clamping rule; the
                ' loop's own LoopType is not changed.
                iLoopType = goLoops(iUnit, iLoop).LoopType 'So Pressure = Flow
                ' Types 10 and 12 are folded into 5 so they share its floor at zero.
                If (iLoopType = 10) Or (iLoopType = 12) Then iLoopType = 5 'Dynamic PID
                ' Type 11 depends on the input type. InputType 0 joins group 5; anything else
                ' becomes -1, which matches no rule, so its low limit may stay negative.
                If iLoopType = 11 Then
                    If goLoops(iUnit, iLoop).InputType = 0 Then 'pressure
                        iLoopType = 5
                    Else
                        iLoopType = -1
                    End If
                End If
                If iLoopType = 15 Then iLoopType = 3 'Hp Volts
                If iLoopType = 16 Then iLoopType = 4 'Hp amps
                ' The name test runs last and overrides every remap above. Because 10 is not in
                ' the floor list below, a loop named Redox keeps a negative low limit.
                If goLoops(iUnit, iLoop).LpName = "Redox" Then iLoopType = 10

                fHighLimit = goLoops(iUnit, iLoop).SPHighLimit
                ' Capping at the high limit first keeps the low limit at or below it; for example,
                ' with a high limit of 50, a value of 80 stores 50.
                If fValue > fHighLimit Then
                    fValue = fHighLimit
                End If

                ' Example: a type 12 loop is remapped to 5. With a high limit of 50, a value of -3
                ' passes the cap unchanged and is then raised to 0, which is what gets stored and
                ' saved.
                If ((iLoopType = 5) Or _
                (iLoopType = 1) Or _
                (iLoopType = 0) Or _
                (iLoopType = 4) Or _
                (iLoopType = 3)) AndAlso _
                 (fValue < 0) Then

                    fValue = 0
                End If

                goLoops(iUnit, iLoop).SPLowLimit = CSng(fValue)


                SaveDBValue(iUnit, iLoop, sCaption, CStr(fValue), True)

            End If  'no else

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgSetLowLimit")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally


        End Try

    End Sub


    ''' <summary>
    ''' Counterpart of ChangeSetLowLimit for the high limit, with the same hardware-and-active gate.
    ''' The value is first raised to the current low limit, then capped by a per-type maximum.
    ''' </summary>
    Public Sub ChangeSetHighLimit(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)


        Const sCaption As String = "SetpointHighLimit"
        Dim fLowLimit As Double

        Try

            If (bHasHdw = True And goLoops(iUnit, iLoop).Active) Then
                Dim iLoopType As Int32
                Dim fHighLimit As Double

                iLoopType = goLoops(iUnit, iLoop).LoopType
                If (iLoopType = 10) Or (iLoopType = 12) Then iLoopType = 5 'Dynamic PID
                If iLoopType = 11 Then
                    If goLoops(iUnit, iLoop).InputType = 0 Then 'pressure
                        iLoopType = 5
                    Else
                        iLoopType = -1
                    End If
                End If
                ' Type 7 is mapped to -1, so it gets no upper cap below.
                If iLoopType = 7 Then iLoopType = -1 'dry pressure
                If iLoopType = 15 Then iLoopType = 3 'Hp Volts
                If iLoopType = 16 Then iLoopType = 4 'Hp amps
                ' As in the low-limit routine, the name test overrides the remaps. Since 10
                ' matches no branch below, a Redox loop is bounded only by its low limit.
                If goLoops(iUnit, iLoop).LpName = "Redox" Then iLoopType = 10

                fLowLimit = goLoops(iUnit, iLoop).SPLowLimit
                ' The raise to the low limit happens before the cap, so the cap decides when they
                ' conflict. For a type 1 loop with a low limit of 1300, a value of 1250 is raised
                ' to 1300 and then cut to 1200, which is what gets stored.
                If fValue < fLowLimit Then
                    fValue = fLowLimit
                End If

                ' Type 6 takes its cap from the loop's OnModeScale. Types 1, 0, 3 and 18 use fixed
                ' caps of 1200, 90, 14 and 35. Every other type, including 5 and 4, has no cap.
                If iLoopType = 6 Then
                    fHighLimit = goLoops(iUnit, iLoop).OnModeScale
                    If fValue > fHighLimit Then
                        fValue = fHighLimit
                    End If
                ElseIf iLoopType = 1 Then
                    If fValue > 1200 Then
                        fValue = 1200
                    End If
                ElseIf iLoopType = 0 Then
                    If fValue > 90 Then
                        fValue = 90
                    End If
                ElseIf iLoopType = 3 Then
                    If fValue > 14 Then
                        fValue = 14
                    End If
                ElseIf iLoopType = 18 Then '686 PH
                    If fValue > 35 Then
                        fValue = 35
                    End If
                End If

                goLoops(iUnit, iLoop).SPHighLimit = CSng(fValue)

                SaveDBValue(iUnit, iLoop, sCaption, CStr(fValue), True)

            End If  'no else

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgSetHighLimit")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Set display high limit.
    ''' </summary>
    ''' <param name="iUnit">unit</param>
    ''' <param name="iLoop">loop</param>
    ''' <param name="fValue">value</param>
    ''' <remarks>
    ''' </remarks>
    Public Sub ChangeDspHighLimit(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)

        Const sCaption As String = "DisplayHighLimit"

        ' Starting fLowLimit at fValue makes the comparison below have no effect without hardware.
        ' With hardware, a display low limit of 10 and a value of 5 store 10 as the high limit.
        Dim fLowLimit As Double = fValue

        Try
            ' Without hardware there is no low limit to compare with, so the value is saved as
            ' it is.
            If (bHasHdw = True) Then
                fLowLimit = goLoops(iUnit, iLoop).DisplayLowLimit
            End If

            If fValue < fLowLimit Then
                fValue = fLowLimit
            End If


            If (bHasHdw = True) Then
                goLoops(iUnit, iLoop).DisplayHighLimit = fValue
            End If

            SaveDBValue(iUnit, iLoop, sCaption, CStr(fValue), True)

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-chgDspHighLimit")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Set display low limit.
    ''' </summary>
    ''' <param name="iUnit">unit</param>
    ''' <param name="iLoop">loop</param>
    ''' <param name="fValue">value</param>
    ''' <remarks>
    ''' </remarks>
    Public Sub ChangeDspLowLimit(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)

        Const sCaption As String = "DisplayLowLimit"

        ' Display limits are clamped only against each other, with no loop-type rules and no
        ' Active check. For example, a display high limit of 100 and a value of 120 store 100 as
        ' the low limit.
        Dim fHighLimit As Double = fValue

        Try

            ' Without hardware there is no high limit to compare with, so the value is saved as
            ' it is.
            If (bHasHdw = True) Then
                fHighLimit = goLoops(iUnit, iLoop).DisplayHighLimit
            End If

            If fValue > fHighLimit Then
                fValue = fHighLimit
            End If

            If (bHasHdw = True) Then
                goLoops(iUnit, iLoop).DisplayLowLimit = fValue
            End If

            SaveDBValue(iUnit, iLoop, sCaption, CStr(fValue), True)

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgDspLowLimit")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Normalization constant setter, with the same pattern of a hardware-gated write and an
    ''' unconditional save.
    ''' </summary>
    Public Sub ChangeNormConst(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)

        Const sCaption As String = "NormConst"

        Try

            If (bHasHdw = True) Then
                goLoops(iUnit, iLoop).NormConst = CSng(fValue)
            End If

            SaveDBValue(iUnit, iLoop, sCaption, CStr(fValue), True)

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgNormConst")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Filter band setter; ChangeFilterGain below follows the same write-then-save pattern.
    ''' </summary>
    Public Sub ChangeFilterBand(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)


        Const sCaption As String = "FilterBand"

        Try

            If bHasHdw = True Then
                goLoops(iUnit, iLoop).FilterBand = CSng(fValue)
            End If

            SaveDBValue(iUnit, iLoop, sCaption, CStr(fValue), True)

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgFilterBand")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Sub


    Public Sub ChangeFilterGain(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)


        Const sCaption As String = "FilterGain"

        Try

            If (bHasHdw = True) Then
                goLoops(iUnit, iLoop).FilterGain = CSng(fValue)
            End If

            SaveDBValue(iUnit, iLoop, sCaption, CStr(fValue), True)

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgFilterGain")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Sets the PWM period. CInt rounds halves to the nearest even whole number, so 2.5 gives 2 and
    ''' 3.5 gives 4, while the database still receives the unrounded text.
    ''' </summary>
    Public Sub ChangePWMPeriod(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)


        Const sCaption As String = "PWMPeriod"

        Try
            If (bHasHdw = True) Then
                goLoops(iUnit, iLoop).PWMPeriod = CInt(fValue)
            End If

            Dim I As Int32

            ' For gas loops the period is shared: every loop of the unit with type LT_GAS, from
            ' index 0 to TRACES_PER_UNIT - 1 and including iLoop itself, is set and saved. The
            ' routine then returns, so the single save at the end is skipped. These LoopType
            ' checks and writes use goLoops whether or not bHasHdw is set.
            If (goLoops(iUnit, iLoop).LoopType = clsB310Loop.LpType.LT_GAS) Then
                For I = 0 To TRACES_PER_UNIT - 1
                    If (goLoops(iUnit, I).LoopType = clsB310Loop.LpType.LT_GAS) Then
                        goLoops(iUnit, I).PWMPeriod = CInt(fValue)
                        SaveDBValue(iUnit, I, sCaption, CStr(fValue), True)

                    End If
                Next I
                Exit Sub
            End If

            ' Gas overlay loops are grouped the same way but separately, so changing an overlay
            ' loop never touches plain gas loops, and the reverse also holds.
            If (goLoops(iUnit, iLoop).LoopType = clsB310Loop.LpType.LT_GASOVLY) Then
                For I = 0 To TRACES_PER_UNIT - 1
                    If (goLoops(iUnit, I).LoopType = clsB310Loop.LpType.LT_GASOVLY) Then
                        goLoops(iUnit, I).PWMPeriod = CInt(fValue)
                        SaveDBValue(iUnit, I, sCaption, CStr(fValue), True)

                    End If
                Next I
                Exit Sub
            End If

            ' Reached only for loops of neither shared type, so only this loop's value is saved.
            SaveDBValue(iUnit, iLoop, sCaption, CStr(fValue), True)

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPwmPeriod")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Sensitivity is set on the unit's TEMP_HDW hardware module, not on a loop object. iLoop is
    ''' offset by 32 to get the probe index, so iLoop 35 addresses probe 3 and is saved under loop
    ''' 3. If the module is missing, the value is still saved.
    ''' </summary>
    Public Sub ChangeSensitivity(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)


        Const sCaption As String = "Sensitivity"


        Try

            If bHasHdw = True Then
                Dim oCtlr As clsB310Controller
                Dim oMod As clsB310HdwModule

                oCtlr = objController(iUnit)
                oMod = oCtlr.HdwModules(TEMP_HDW)

                If Not oMod Is Nothing Then
                    oMod.ProbeSensitivity(iLoop - 32) = CSng(fValue)
                End If
            End If

            SaveDBValue(iUnit, iLoop - 32, sCaption, CStr(fValue), True)

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgSensitivity")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' gLoopFormat is updated even without hardware, so the display format follows the new setting.
    ''' It is updated after the save, so if SaveDBValue throws, gLoopFormat keeps its old value.
    ''' </summary>
    Public Sub ChangeDecimalPlaces(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal iValue As Int32)

        Const sCaption As String = "DecimalPlaces"


        Try

            If (bHasHdw = True) Then
                goLoops(iUnit, iLoop).DecimalPlaces = iValue
            End If

            SaveDBValue(iUnit, iLoop, sCaption, CStr(iValue), True)

            gLoopFormat(iUnit, iLoop) = iValue


        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgDecimalPlaces")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' The flag is turned on only for a value of exactly 1, and any other number turns it off. The
    ''' raw number is still saved, so a value of 2 saves "2" while the loop gets False.
    ''' </summary>
    Public Sub ChangemAmp0To20(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal iValue As Double)

        Const sCaption As String = "mAmp0To20"

        Try

            If bHasHdw = True Then


                If iValue = 1 Then
                    goLoops(iUnit, iLoop).mAmp0To20 = True
                Else
                    goLoops(iUnit, iLoop).mAmp0To20 = False
                End If
            End If

            SaveDBValue(iUnit, iLoop, sCaption, CStr(iValue), True)

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgMAmp0to20")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Deadband setter, with the same hardware-gated write and unconditional save.
    ''' </summary>
    Public Sub ChangeDeadBand(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)


        Const sCaption As String = "Deadband"

        Try

            If (bHasHdw = True) Then
                goLoops(iUnit, iLoop).DeadBand = CSng(fValue)
            End If

            SaveDBValue(iUnit, iLoop, sCaption, CStr(fValue), True)

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgDeadBand")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' SetZero lets the loop recompute its calibration. The three results, CalSpanGain, InputOffset
    ''' and ZeroStandard, are then read back and saved in that order. Without hardware, nothing is
    ''' computed or saved.
    ''' </summary>
    Public Sub ChangeZeroCalib(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Single)

        ' 1.651 Store calibration setting 
        Dim sLpSetting(3) As String
        sLpSetting(0) = "CalSpanGain"
        sLpSetting(1) = "InputOffset"
        sLpSetting(2) = "ZeroStandard"

        Try
            Dim fValues(3) As Double

            If (bHasHdw = True) Then
                goLoops(iUnit, iLoop).SetZero(fValue)

                fValues(0) = goLoops(iUnit, iLoop).CalSpanGain
                fValues(1) = goLoops(iUnit, iLoop).InputOffset
                fValues(2) = goLoops(iUnit, iLoop).ZeroStandard

                ' Only the last of the three saves passes True as the final argument, which is the
                ' same value the single-setting routines here pass.
                SaveDBValue(iUnit, iLoop, sLpSetting(0), CStr(fValues(0)), False)
                SaveDBValue(iUnit, iLoop, sLpSetting(1), CStr(fValues(1)), False)
                SaveDBValue(iUnit, iLoop, sLpSetting(2), CStr(fValues(2)), True)

            End If

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgZeroCalib")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Span calibration follows the zero routine, then also copies its results into the unit's
    ''' control INI and the UnitIni cache for TMFC inputs.
    ''' </summary>
    Public Sub ChangeSpanCalib(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Single)


        ' 1.651 Store calibration setting 
        Dim sLpSetting(3) As String
        sLpSetting(0) = "CalSpanGain"
        sLpSetting(1) = "InputOffset"
        sLpSetting(2) = "ZeroStandard"

        Try
            Dim fValues(3) As Double

            ' As with the zero calibration, nothing is saved without hardware, so the stored
            ' calibration stays as it was.
            If (bHasHdw = True) Then
                goLoops(iUnit, iLoop).SetSpan(fValue)

                fValues(0) = goLoops(iUnit, iLoop).CalSpanGain
                fValues(1) = goLoops(iUnit, iLoop).InputOffset
                fValues(2) = goLoops(iUnit, iLoop).ZeroStandard
            Else
                Exit Sub
            End If

            SaveDBValue(iUnit, iLoop, sLpSetting(0), CStr(fValues(0)), False)
            SaveDBValue(iUnit, iLoop, sLpSetting(1), CStr(fValues(1)), False)
            SaveDBValue(iUnit, iLoop, sLpSetting(2), CStr(fValues(2)), True)

            Dim nModule As Integer
            Dim nDevice As Integer
            nModule = goLoops(iUnit, iLoop).InputModule
            nDevice = goLoops(iUnit, iLoop).InputDevice

            ' Only input module 5 with devices 3 to 7 is mirrored. Device 3 maps to index 0, named
            ' "Ovl", and devices 4 to 7 map to 1 to 4. For example, device 5 writes the keys
            ' TMFC2Offset, TMFC2ZeroStd and TMFC2CalGain.
            If nModule = 5 And nDevice > 2 And nDevice < 8 Then    '3 - 7 only
                nDevice = nDevice - 3  '0 - 4    Overlay ,A,B,C,D
                Dim sTmfcName As String
                If nDevice = 0 Then
                    sTmfcName = "Ovl"
                Else
                    sTmfcName = CStr(nDevice)
                End If

                SaveControlIniValue(iUnit, "TMFC" & sTmfcName & "Offset", CStr(fValues(1)))
                ' The INI text keeps the full offset, but the cached TMFCOffset is passed through
                ' CInt, so 12.6 becomes 13. The zero standard and gain are cached as Single.
                UnitIni(iUnit).TMFCOffset(nDevice) = CInt(fValues(1))
                SaveControlIniValue(iUnit, "TMFC" & sTmfcName & "ZeroStd", CStr(fValues(2)))
                UnitIni(iUnit).TMFCZeroStd(nDevice) = CSng(fValues(2))
                SaveControlIniValue(iUnit, "TMFC" & sTmfcName & "CalGain", CStr(fValues(0)))
                UnitIni(iUnit).TMFCCalGain(nDevice) = CSng(fValues(0))

            End If


        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgSpanCalib")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Stores the pump calibration flow rate; GetPumpCalibration reads the same CalFlowRate setting
    ''' back.
    ''' </summary>
    Public Sub ChangePumpCalibration(ByVal iUnit As Int32, ByVal iLoop As Int32, ByVal fValue As Double)


        Const sCaption As String = "CalFlowRate"

        Try

            If (bHasHdw = True) Then
                goLoops(iUnit, iLoop).PumpCalFlowRate = fValue
            End If

            SaveDBValue(iUnit, iLoop, sCaption, CStr(fValue), True)

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPumpCalib")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Returns the stored CalFlowRate text exactly as GetDBValue gives it, without parsing. On an
    ''' exception the message is shown and the function returns Nothing, because its result was
    ''' never assigned.
    ''' </summary>
    Public Function GetPumpCalibration(ByVal iUnit As Int32, ByVal iLoop As Int32) As String


        Const sCaption As String = "CalFlowRate"

        Try

            Dim sTemp(20) As String
            Dim sData As String = ""

            sData = GetDBValue(iUnit, iLoop, sCaption)

            GetPumpCalibration = sData

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetPumpCalib")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Reads the stored Loopname setting for the loop; as with GetPumpCalibration, an exception
    ''' leaves the result as Nothing.
    ''' </summary>
    Public Function GetLoopName(ByVal iUnit As Int32, ByVal iLoop As String) As String

        Const sCaption As String = "Loopname"

        Try

            Dim sTemp As String = ""

            sTemp = GetDBValue(iUnit, iLoop, sCaption)

            GetLoopName = sTemp

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetLoopName")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Formats a numeric string with the number of decimals chosen by size: four below 1, two below
    ''' 10, one below 100, and none otherwise. The sign is removed first and added back at the end,
    ''' so -3.14159 becomes 3.14 and then -3.14.
    ''' </summary>
    Public Function AutoFormat(sTemp As String) As String

        Try

            Dim sNew As String
            Dim fConvert As Boolean

            sNew = ""

            fConvert = False
            ' Val reads the leading numeric part of the text and gives 0 when the text does not
            ' start with a number, so "abc" formats as 0.0000.
            If Val(sTemp) < 0 Then
                fConvert = True
                sTemp = CStr(System.Math.Abs(Val(sTemp)))
            End If

            ' Format rounds only after the band has been chosen, so 9.999 falls in the two-place
            ' band and prints as 10.00.
            If Val(sTemp) < 1 Then    'fix limit resolution (<10 -> <1)
                sNew = Format(Val(sTemp), "####0.0000")
            ElseIf Val(sTemp) < 10 Then
                sNew = Format(Val(sTemp), "#####0.00")
            ElseIf Val(sTemp) < 100 Then
                sNew = Format(Val(sTemp), "######0.0")
            Else
                sNew = Format(Val(sTemp), "#######0")
            End If

            ' The minus sign is added to the already formatted text, so a tiny negative such as
            ' -0.00001 comes out as -0.0000.
            If fConvert = True Then sNew = "-" & sNew

            AutoFormat = sNew

        Catch oExcept As Exception
            MsgBox(oExcept.Message & vbNewLine & vbNewLine & oExcept.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-AutoFormat")
            If Not EvLogger Is Nothing Then Call EvLogger.LogEvent(LogType.INFORMATION, LogTargets.APPLICATIONLOG, oExcept.Message & oExcept.StackTrace)
        Finally

        End Try

    End Function

#End Region

End Module
End Namespace
