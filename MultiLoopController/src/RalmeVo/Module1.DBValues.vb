' Moves the settings of a single control loop between a unit's CONTROL<n>.CFG text file in the
' Active folder and the in-memory loop objects. SendFileDBtoDLL reads the whole file and isolates
' one loop's section with GetLoopSection. It then pulls each key with GetString, swaps non-numeric
' text for a default, and assigns the result to goLoops(iUnit, iLoop) and a few module-level
' tables. SaveDBValue rewrites one key's value inside a loop section by splicing strings and
' writing the whole file back, and GetDBValue reads back a single key. All three build the same
' path from WRITEDRIVE and the unit number, and they report exceptions by message box and EvLogger
' instead of rethrowing.
Imports System.IO
Imports B310CTRL
Imports B310CTRL.clsB310Loop

Namespace RalmeVo
Partial Module Module1

    ''' <summary>
    ''' Loads every stored setting of one loop into goLoops(iUnit, iLoop) in a fixed order. A key
    ''' whose text isn't numeric falls back to a default, which is 0 unless noted, so a missing or
    ''' garbled key doesn't stop the load. An exception abandons the remaining keys but keeps the
    ''' fields already assigned.
    ''' </summary>
    Sub SendFileDBtoDLL(ByVal iUnit As Integer, ByVal iLoop As Integer)
        Dim sText As String
        Dim sAllText As String
        Dim sLoopHeader As String
        Dim sLpName As String
        Dim iDevice As Integer
        Dim iModule As Integer
        Dim iType As Integer
        Dim iPtr2 As Integer
        Dim sFileName As String

        Try
            iModule = 0
            iType = 0
            iPtr2 = 0

            ' For example, unit 2 gives WRITEDRIVE & "Active\CONTROL2.CFG"; SaveDBValue and
            ' GetDBValue build the identical path, so all three work on the same file.
            sFileName = WRITEDRIVE & "Active\" & "CONTROL" & iUnit & ".CFG"

            sAllText = ReadTextFile(sfileName)

            ' Every later lookup reads from this loop's section text, not from the whole file.
            sLoopHeader = GetLoopSection(sAllText, iLoop)
            'Loop name
            sLpName = GetString(sLoopHeader, "Loopname")

            goLoops(iUnit, iLoop).LpName = sLpName
            ' The pressure-control flag is set on UnitIni(0) whatever iUnit is. It is only ever
            ' turned on here, never cleared, when the loop name equals "Press" on a QUAVOVEX310
            ' unit.
            If (sLpName = "Press" And UnitIni(0).UnitType = HardwareType.QUAVOVEX310) Then UnitIni(0).PressureCtrl = True

            'Input Device
            sText = GetString(sLoopHeader, "InputDevice")
            ' IsNumeric returns False for an empty string, so an absent value becomes "0". CInt
            ' rounds to the nearest even integer on a tie, so "2.5" gives 2 and "3.5" gives 4.
            If (Not IsNumeric(sText)) Then sText = "0"
            iDevice = CInt(sText)

            'Input Module
            sText = GetString(sLoopHeader, "InputModule")
            If (Not IsNumeric(sText)) Then sText = "0"
            iModule = CInt(sText)
            'Input Type
            sText = GetString(sLoopHeader, "InputType")
            If (Not IsNumeric(sText)) Then sText = "0"
            iType = CInt(sText)
            ' A type of 0 or 255 means no input is assigned. The Assign call is skipped, and the
            ' loop keeps whatever input assignment it already had.
            If (iType = 255 Or iType = 0) Then
                'Do Nothing
            Else
                ' Arguments go module first and device second, although the file lists the device
                ' first; e.g. InputDevice=4, InputModule=1, InputType=3 gives AssignInputDev(1, 4,
                ' CType(3, InType)).
                goLoops(iUnit, iLoop).AssignInputDev(iModule, iDevice, CType(iType, InType))
            End If
            'Output A Device
            sText = GetString(sLoopHeader, "OutputADevice")
            ' iDevice, iModule and iType are overwritten for each output block, so the input's
            ' values never carry into an output assignment.
            If (Not IsNumeric(sText)) Then sText = "0"
            iDevice = CInt(sText)
            'Output A Module
            sText = GetString(sLoopHeader, "OutputModuleA")
            If (Not IsNumeric(sText)) Then sText = "0"
            iModule = CInt(sText)
            'Output A Type
            sText = GetString(sLoopHeader, "OutputTypeA")
            If (Not IsNumeric(sText)) Then sText = "0"
            iType = CInt(sText)
            If (iType = 255 Or iType = 0) Then
                'Do Nothing
            Else
                goLoops(iUnit, iLoop).AssignOutputDevA(iModule, iDevice, CType(iType, OutType))
            End If
            'Output B Device
            sText = GetString(sLoopHeader, "OutputBDevice")
            If (Not IsNumeric(sText)) Then sText = "0"
            iDevice = CInt(sText)
            'Output B Module
            sText = GetString(sLoopHeader, "OutputModuleB")
            If (Not IsNumeric(sText)) Then sText = "0"
            iModule = CInt(sText)
            'Output B Type
            sText = GetString(sLoopHeader, "OutputTypeB")
            If (Not IsNumeric(sText)) Then sText = "0"
            iType = CInt(sText)
            If (iType = 255 Or iType = 0) Then
                'Do Nothing
            Else
                goLoops(iUnit, iLoop).AssignOutputDevB(iModule, iDevice, CType(iType, OutType))
            End If
            'Aux Out Action
            sText = GetString(sLoopHeader, "AuxOutAction")
            If (Not IsNumeric(sText)) Then sText = "0"
            ' CType from a numeric string to an enum does not check membership, so a number with
            ' no matching Action member is stored as is.
            goLoops(iUnit, iLoop).AuxOutAction = CType(sText, Action)
            'Aux Output Device
            sText = GetString(sLoopHeader, "AuxOutputDevice")
            If (Not IsNumeric(sText)) Then sText = "0"
            iDevice = CInt(sText)
            'Aux Output Module
            sText = GetString(sLoopHeader, "AuxOutputModule")
            If (Not IsNumeric(sText)) Then sText = "0"
            iModule = CInt(sText)
            'Aux Output Type
            sText = GetString(sLoopHeader, "AuxOutType")
            If (Not IsNumeric(sText)) Then sText = "0"
            iType = CInt(sText)
            If (iType = 255 Or iType = 0) Then
                'Do Nothing
            Else
                goLoops(iUnit, iLoop).AssignAuxOutDev(iModule, iDevice, CType(iType, OutType))
            End If
            'Units
            sText = GetString(sLoopHeader, "Units")
            goLoops(iUnit, iLoop).Units = sText
            'Cascade From
            sText = GetString(sLoopHeader, "CascadeFrom")
            ' Unlike most keys, CascadeFrom falls back to -1 rather than 0 when its text is not
            ' numeric.
            If (Not IsNumeric(sText)) Then sText = "-1"
            goLoops(iUnit, iLoop).CascadeFrom = CInt(sText)
            'Cascade Gain
            sText = GetString(sLoopHeader, "CascadeGain")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).CascadeGain = CDbl(sText)
            'Cascade Linear
            sText = GetString(sLoopHeader, "CascadeLinear")
            If (Not IsNumeric(sText)) Then sText = "0"
            ' Any positive number counts as enabled; 0, negatives and values that round to 0 (e.g.
            ' "0.4") give False.
            If (CInt(sText) > 0) Then
                goLoops(iUnit, iLoop).CascLinear = True
            Else
                goLoops(iUnit, iLoop).CascLinear = False
            End If
            'Cascade High Limit
            sText = GetString(sLoopHeader, "CascadeHighLimit")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).CascadeHiLim = CDbl(sText)
            'Cascade Low Limit
            sText = GetString(sLoopHeader, "CascadeLowLimit")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).CascadeLoLim = CDbl(sText)
            'Cascade Offset
            sText = GetString(sLoopHeader, "CascadeOffset")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).CascadeOffset = CDbl(sText)
            'Cascade Enable
            sText = GetString(sLoopHeader, "CascadeEnable")
            If (Not IsNumeric(sText)) Then sText = "0"
            If (CInt(sText) > 0) Then
                goLoops(iUnit, iLoop).CascadeEnable = True
            Else
                goLoops(iUnit, iLoop).CascadeEnable = False
            End If
            'ControlMode
            sText = GetString(sLoopHeader, "ControlMode")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).ControlMode = CType(sText, ContMode)
            'Deadband
            sText = GetString(sLoopHeader, "Deadband")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).DeadBand = CDbl(sText)
            'DGain
            sText = GetString(sLoopHeader, "DGain")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).DGain = CDbl(sText)
            'Display Number
            sText = GetString(sLoopHeader, "Dispnum")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).DisplayNumber = CInt(sText)
            'Display Low Limit
            sText = GetString(sLoopHeader, "DisplayLowLimit")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).DisplayLowLimit = CInt(sText)
            'Display High Limit
            sText = GetString(sLoopHeader, "DisplayHighLimit")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).DisplayHighLimit = CInt(sText)
            'Enable Calibration
            sText = GetString(sLoopHeader, "EnableCalibration")
            If (Not IsNumeric(sText)) Then sText = "0"
            If (CInt(sText) > 0) Then
                goLoops(iUnit, iLoop).EnableCalibration = True
            Else
                goLoops(iUnit, iLoop).EnableCalibration = False
            End If
            'I Gain
            sText = GetString(sLoopHeader, "IGain")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).IGain = CDbl(sText)
            'PWM Period
            sText = GetString(sLoopHeader, "PWMPeriod")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).PWMPeriod = CInt(sText)
            'Loop Type
            sText = GetString(sLoopHeader, "LoopType")
            ' LoopType has no default: non-numeric text leaves the loop's current type untouched.
            If (Not IsNumeric(sText)) Then
            Else
                goLoops(iUnit, iLoop).LoopType = CType(sText, LpType)
            End If
            'PWM Period
            sText = GetString(sLoopHeader, "PWMPeriod")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).PWMPeriod = CInt(sText)
            'Norm Const
            sText = GetString(sLoopHeader, "NormConst")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).NormConst = CDbl(sText)
            'OnMode Scale
            sText = GetString(sLoopHeader, "OnModeScale")
            ' OnModeScale defaults to 100 here and is read again further down with the same
            ' default, so the later assignment is the one that stands.
            If (Not IsNumeric(sText)) Then sText = "100.0"
            goLoops(iUnit, iLoop).OnModeScale = CDbl(sText)
            'Output Action
            sText = GetString(sLoopHeader, "OutputAction")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).OutputAction = CType(sText, Action)
            'Output Mult
            sText = GetString(sLoopHeader, "OutputMult")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).OutputMult = CDbl(sText)
            'P Gain
            sText = GetString(sLoopHeader, "PGain")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).PGain = CDbl(sText)
            'Primary 1
            sText = GetString(sLoopHeader, "Primary1")
            If (Not IsNumeric(sText)) Then sText = "0"
            If (CInt(sText) > 0) Then
                goLoops(iUnit, iLoop).Primary = True
            Else
                goLoops(iUnit, iLoop).Primary = False
            End If
            'Pump Assign
            sText = GetString(sLoopHeader, "PumpAsgn")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).PumpAssign = CInt(sText)
            'Filter Band
            sText = GetString(sLoopHeader, "FilterBand")
            If (Not IsNumeric(sText)) Then
                ' CStr(0) gives "0" and CStr(1.0) below gives "1", so FilterBand defaults to 0 and
                ' FilterGain to 1.
                sText = CStr(0)
            End If
            goLoops(iUnit, iLoop).FilterBand = CType(sText, Single)
            'Filter Gain
            sText = GetString(sLoopHeader, "FilterGain")
            If (Not IsNumeric(sText)) Then
                sText = CStr(1.0)
            End If
            goLoops(iUnit, iLoop).FilterGain = CSng(sText)
            'Agitator Boost
            sText = GetString(sLoopHeader, "AgitBoostStart")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).AgitBoostStart = CDbl(sText)
            sText = GetString(sLoopHeader, "AgitBoostInc")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).AgitBoostInc = CDbl(sText)

            'Input Offset
            sText = GetString(sLoopHeader, "InputOffset")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).InputOffset = CInt(sText)

            sText = GetString(sLoopHeader, "CalSpanGain")
            ' CalSpanGain defaults to 1 rather than 0.
            If (Not IsNumeric(sText)) Then sText = "1"
            goLoops(iUnit, iLoop).CalSpanGain = CDbl(sText)
            'Zero Standard
            sText = GetString(sLoopHeader, "ZeroStandard")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).ZeroStandard = CDbl(sText)

            'Sensitivity for Cal
            sText = GetString(sLoopHeader, "Sensitivity")
            If (IsNumeric(sText) = False) Then sText = "0"
            ' This branch depends on LoopType having been assigned above, so the LoopType read
            ' must stay before this one. Only LT_SSPH loops keep the sensitivity on the loop
            ' object; every other type writes it into the unit's analog-output hardware module,
            ' indexed by loop number.
            If (goLoops(iUnit, iLoop).LoopType = LpType.LT_SSPH) Then
                goLoops(iUnit, iLoop).Sensitivity = CSng(sText)
            Else
                Dim iBoard As B310CTRL.clsB310HdwModule = objController(iUnit).HdwModules(HdwModuleTypes.AnalogOut)

                ' If the unit has no analog-output module, the sensitivity value is dropped
                ' silently.
                If (Not iBoard Is Nothing) Then iBoard.ProbeSensitivity(iLoop) = CSng(sText)
            End If
            'Select Case Type Current and 0 - 20mA
            sText = GetString(sLoopHeader, "mAmp0To20")
            If (Not IsNumeric(sText)) Then sText = "0"
            ' This flag and the ABS/DEV flags below require exactly 1, so a stored 2 gives False
            ' here, whereas Active or CascadeEnable would treat 2 as True.
            If (CInt(sText) = 1) Then
                goLoops(iUnit, iLoop).mAmp0To20 = True
            Else
                goLoops(iUnit, iLoop).mAmp0To20 = False
            End If
            'Pump Calibration Flow Rate
            sText = GetString(sLoopHeader, "CalFlowRate")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).PumpCalFlowRate = CDbl(sText)
            'Pump Total Flow Rate
            sText = GetString(sLoopHeader, "TotalFlowRate")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).PumpTotalFlowRate = CDbl(sText)
            'Set On Mode Percent
            sText = GetString(sLoopHeader, "OnModeScale")
            If (Not IsNumeric(sText)) Then sText = "100"
            goLoops(iUnit, iLoop).OnModeScale = CDbl(sText)


            sText = GetString(sLoopHeader, "ABSEnable")
            If (Not IsNumeric(sText)) Then sText = "0"
            If (CInt(sText) = 1) Then
                goLoops(iUnit, iLoop).ABSEnable = True
            Else
                goLoops(iUnit, iLoop).ABSEnable = False
            End If

            sText = GetString(sLoopHeader, "ABSAudible")
            If (Not IsNumeric(sText)) Then sText = "0"
            If (CInt(sText) = 1) Then
                goLoops(iUnit, iLoop).ABSAudible = True
            Else
                goLoops(iUnit, iLoop).ABSAudible = False
            End If

            sText = GetString(sLoopHeader, "DEVLow")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).DEVLowLimit = CDbl(sText)

            sText = GetString(sLoopHeader, "DEVHigh")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).DEVHighLimit = CDbl(sText)

            sText = GetString(sLoopHeader, "DEVEnable")
            If (Not IsNumeric(sText)) Then sText = "0"
            If (CInt(sText) = 1) Then
                goLoops(iUnit, iLoop).DEVEnable = True
            Else
                goLoops(iUnit, iLoop).DEVEnable = False
            End If

            sText = GetString(sLoopHeader, "DEVAudible")
            If (Not IsNumeric(sText)) Then sText = "0"
            If (CInt(sText) = 1) Then
                goLoops(iUnit, iLoop).DEVAudible = True
            Else
                goLoops(iUnit, iLoop).DEVAudible = False
            End If

            sText = GetString(sLoopHeader, "ShutDown")
            ' The shutdown text is stored raw with no numeric check, and BuildShutDnMask is called
            ' right after so that it works from this loop's freshly stored entry.
            gAlmShut(iUnit, iLoop) = sText

            BuildShutDnMask(iUnit, iLoop)

            sText = GetString(sLoopHeader, "DecimalPlaces")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).DecimalPlaces = CInt(sText)
            ' The same decimal-place count is kept both on the loop object and in gLoopFormat.
            gLoopFormat(iUnit, iLoop) = CInt(sText)


            sText = GetString(sLoopHeader, "Active")
            If (Not IsNumeric(sText)) Then sText = "0"
            If (CInt(sText) > 0) Then
                goLoops(iUnit, iLoop).Active = True
            Else
                goLoops(iUnit, iLoop).Active = False
            End If

            'Setpoint High Limit
            sText = GetString(sLoopHeader, "SetpointHighLimit")
            ' The high limit defaults to 1200. Both limits are stored and passed to their Change
            ' routines before the setpoint itself is assigned.
            If (Not IsNumeric(sText)) Then sText = "1200"
            goLoops(iUnit, iLoop).SPHighLimit = CDbl(sText)
            ChangeSetHighLimit(iUnit, iLoop, CDbl(sText))
            'Setpoint Low Limit
            sText = GetString(sLoopHeader, "SetpointLowLimit")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).SPLowLimit = CDbl(sText)
            ChangeSetLowLimit(iUnit, iLoop, CDbl(sText))
            'Setpoint
            sText = GetString(sLoopHeader, "Setpoint")
            If (Not IsNumeric(sText)) Then sText = "0"
            goLoops(iUnit, iLoop).SetPoint = CDbl(sText)


            sText = GetString(sLoopHeader, "ABSLow")
            If (Not IsNumeric(sText)) Then sText = "0"
            ' The absolute alarm limits are not set on the loop object here; they go only through
            ' ChangeAlarmABSLowLimit and ChangeAlarmABSHighLimit.
            ChangeAlarmABSLowLimit(iUnit, iLoop, CDbl(sText))
            sText = GetString(sLoopHeader, "ABSHigh")
            If (Not IsNumeric(sText)) Then sText = "0"
            ChangeAlarmABSHighLimit(iUnit, iLoop, CDbl(sText))
        Catch ex As Exception
            ' The error is shown to the user and logged, then the routine returns normally, so the
            ' caller cannot tell the load was incomplete.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SendDBtoDLL")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error_Normal, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Replaces one key's value in one loop's section by finding, in turn, the "[NN]" header, the
    ''' next "[", the key, its "=", and the line break after it. It then rebuilds the whole file
    ''' text and writes it back. Any marker that is not found ends the routine without writing and
    ''' without an error; Flush is only passed on to WriteTextFile.
    ''' </summary>
    Sub SaveDBValue(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal sSection As String, ByVal sValue As String, Optional ByVal Flush As Boolean = False)

        Dim lStart As Long
        Dim lEnd As Long
        Dim lStartV As Long
        Dim lEndV As Long
        Dim lEndLine As Long
        Dim sFileName As String
        Dim sHdr As String
        Dim sVHdr As String
        ' Slot use: 0 is the whole file, 10 the loop section, 1 the text before the section, 6 the
        ' text from the next section on, 2 the section up to "=", 4 the section from the line
        ' break, 8 the rebuilt section and 9 the rebuilt file.
        Dim saSplitStr(10) As String
        Dim sChar As String = vbCrLf

        Try
            If (Not EvLogger Is Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.QUAVOVEXTrace1, clsQUAVOVEXEventLogger.LogTargets.Log, "SaveDBValue - " & sSection & " " & sValue & ".")

            sFileName = WRITEDRIVE & "Active\" & "CONTROL" & iUnit & ".CFG"
            ' With no file there is nothing to edit, so the save is skipped quietly.
            If (Not File.Exists(sFileName)) Then Exit Sub

            'Get into in string array
            saSplitStr(0) = ReadTextFile(sFileName)

            'Get Loop
            If (iLoop > 9) Then
                ' Headers are two-digit and zero-padded: loop 3 becomes "[03]", loop 9 becomes
                ' "[09]" and loop 12 becomes "[12]".
                sHdr = "[" & iLoop & "]"
            Else
                sHdr = "[" & "0" & iLoop & "]"
            End If
            sVHdr = "["
            ' InStr is 1-based and returns 0 when the text is absent. CompareMethod.Text makes
            ' both the header and key searches ignore case.
            lStart = InStr(1, saSplitStr(0), sHdr, CompareMethod.Text)
            If (lStart <= 0) Then Exit Sub
            ' Starting one past the header skips its own "[" and finds the next section's header.
            ' For a loop whose section is last in the file, no "[" follows, InStr returns 0, and
            ' the routine exits without saving.
            lEnd = InStr(CInt(lStart + 1), saSplitStr(0), sVHdr, CompareMethod.Text)
            If (lEnd <= lStart) Then Exit Sub

            'save off string array
            saSplitStr(10) = Mid(saSplitStr(0), CInt(lStart), CInt(lEnd - lStart))

            'Get the section to the lt of the Loop Header
            saSplitStr(1) = Mid(saSplitStr(0), 1, CInt(lStart - 1))
            'Get the section to the right of the Loop Header
            saSplitStr(6) = Mid(saSplitStr(0), CInt(lEnd))

            'Look for Section within loop
            sChar = vbCrLf
            ' This is a plain substring search in the section, and the first hit wins. A key such
            ' as "Gain" would match inside "CascadeGain" if that line comes first.
            lStartV = InStr(1, saSplitStr(10), sSection, CompareMethod.Text)
            If (lStartV <= 0) Then Exit Sub

            ' The first "=" at or after the key's position is taken as that key's separator.
            lEndV = InStr(CInt(lStartV), saSplitStr(10), "=", CompareMethod.Text)
            If (lEndV <= lStartV) Then Exit Sub
            ' Only a CRLF pair ends the value, so the value's line must end with vbCrLf before the
            ' next section begins.
            lEndLine = InStr(CInt(lEndV + 1), saSplitStr(10), sChar, CompareMethod.Text)
            If (lEndLine <= lEndV) Then Exit Sub

            'Get the section to the lt of the variable
            saSplitStr(2) = Mid(saSplitStr(10), 1, CInt(lEndV))
            'Get the section to the right of the variable
            saSplitStr(4) = Mid(saSplitStr(10), CInt(lEndLine))
            'Load new value
            saSplitStr(8) = saSplitStr(2) & sValue & saSplitStr(4)
            'Create Entire string
            saSplitStr(9) = saSplitStr(1) & saSplitStr(8) & saSplitStr(6)
            'save file
            WriteTextFile(sFileName, saSplitStr(9), Flush)
            If (Not EvLogger Is Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.QUAVOVEXTrace1, clsQUAVOVEXEventLogger.LogTargets.Log, "Exit SaveDBValue")
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error_Normal, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Returns the raw text of one key from one loop's section, with no numeric check or default
    ''' applied.
    ''' </summary>
    Function GetDBValue(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal sSection As String) As String

        Dim sValue As String = ""
        Dim sFileName As String = ""
        Dim sTotalText As String = ""
        Dim sLoopText As String

        Try
            'Get FileName
            sFileName = WRITEDRIVE & "Active\" & "CONTROL" & iUnit & ".CFG"
            ' A missing file gives an empty string, the same result as an empty value.
            If (File.Exists(sFileName) = False) Then Return ""

            sTotalText = ReadTextFile(sFileName)

            sLoopText = GetLoopSection(sTotalText, iLoop)

            'Get the value
            sValue = GetString(sLoopText, sSection)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetDBValue")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error_Normal, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        Finally

        End Try

        ' Because the return sits after the Try block, an exception also leads here, returning
        ' whatever sValue held, usually "".
        Return sValue
    End Function

End Module
End Namespace
