' Applies single loop settings (output and input assignment, loop type, primary flag, absolute and
' deviation alarms) for a given unit and loop, and rebuilds the per-unit table of active alarms.
' Setters that change the live loop object in goLoops do so only when bHasHdw is set. Every Change
' routine then stores its value through SaveDBValue under a fixed tag name, so settings are kept
' on a machine without hardware too. A module number of 255 releases an output or input device
' instead of assigning one. GetActiveAlarms calls ClearActiveAlarms for each unit first, because
' it only ever sets alarm flags to True. Each routine handles its own exceptions with a message
' box and, when EvLogger exists, a log entry, rather than passing them to the caller.
Imports System.IO
Imports B310CTRL
Imports B310CTRL.clsB310Loop
Imports System.Data.OleDb
Imports System.Runtime.Remoting
Namespace RalmeVo
Partial Module Module1
    ''' <summary>
    ''' Pushes the output action string to the live loop only when hardware is present, but stores
    ''' it under the OutputAction tag with flush on in either case. If the hardware write throws,
    ''' the save is skipped.
    ''' </summary>
    Sub ChangeLoopOutputAction(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As String)
        Dim sTag As String = "OutputAction"
        Try
            If bHasHdw = True Then
                goLoops(iUnit, iLoop).OutputAction = iValue
            End If
            SaveDBValue(iUnit, iLoop, sTag, iValue, True)
        Catch ex As Exception
            ' The user sees the error first. The log write is skipped when EvLogger has not been
            ' created, and the exception ends here instead of reaching the caller. Every routine
            ' below repeats this pattern with its own caption.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLoopOutAction")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Records the output type in the database only; the live loop is not changed here. idx 0
    ''' selects the A tag and any other value, negatives included, selects B, so idx 1 stores
    ''' OutputTypeB.
    ''' </summary>
    Sub ChangeLoopOutputType(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                    ByVal idx As Integer, ByVal iValue As String, ByVal Flush As Boolean)
        Dim sTag As String
        Dim sType As String = "OutputType"
        Try
            If idx = 0 Then
                sTag = sType & "A"
            Else
                sTag = sType & "B"
            End If

            SaveDBValue(iUnit, iLoop, sTag, iValue, Flush)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLoopOutType")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The slot letter goes between the two parts, giving OutputADevice or OutputBDevice rather
    ''' than a suffix. These names must match the ones ChangeLoopOutputAssignment builds for the
    ''' same slot.
    ''' </summary>
    Sub ChangeLoopOutputDevice(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                                ByVal idx As Integer, ByVal iValue As String)
        Dim sTag As String
        Dim sType As String = "Output"
        Dim sType2 As String = "Device"

        Try

            If idx = 0 Then
                sTag = sType & "A" & sType2
            Else
                sTag = sType & "B" & sType2
            End If
            SaveDBValue(iUnit, iLoop, sTag, iValue, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpOutDevice")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Database-only like the type setter, but always saved with flush on, under OutputModuleA for
    ''' idx 0 and OutputModuleB otherwise.
    ''' </summary>
    Sub ChangeLoopOutputModule(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                             ByVal idx As Integer, ByVal iValue As String)
        Dim sTag As String
        Dim sType As String = "OutputModule"
        Try

            If idx = 0 Then
                sTag = sType & "A"
            Else
                sTag = sType & "B"
            End If

            SaveDBValue(iUnit, iLoop, sTag, iValue, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpOutModule")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Applies a module, device and type to output slot A (idx 0) or B (any other idx) and stores
    ''' all three values. The tag names it builds match those of the single-field setters above, so
    ''' idx 1 yields OutputModuleB, OutputBDevice and OutputTypeB.
    ''' </summary>
    Sub ChangeLoopOutputAssignment(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                             ByVal idx As Integer, ByVal iMod As Integer, ByVal idev As Integer, _
                             ByVal iType As Integer, ByVal Flush As Boolean)
        Dim sTag As String
        Dim sType As String = ""
        Dim sMod As String = "OutputModule"
        Dim sDev As String = "Output"
        Dim sDev2 As String = "Device"
        Dim sOT As String = "OutputType"

        Try

            ' sType is empty, so sTag ends up as just the letter that is then spliced into each of
            ' the three tags.
            If idx = 0 Then
                sTag = sType & "A"
            Else
                sTag = sType & "B"
            End If
            sMod = sMod & sTag
            sDev = sDev & sTag & sDev2
            sOT = sOT & sTag

            ' Module 255 selects release: the device and type passed in are overridden to 255 and
            ' 0, so the stored record matches the released slot. For example, idx 0, iMod 255,
            ' idev 3 and iType 2 saves OutputModuleA=255, OutputADevice=255 and OutputTypeA=0.
            If iMod = 255 Then
                idev = 255
                iType = 0
                If idx = 0 Then
                    If bHasHdw = True Then
                        goLoops(iUnit, iLoop).ReleaseOutputDevA()
                    End If
                Else
                    If bHasHdw = True Then
                        goLoops(iUnit, iLoop).ReleaseOutputDevB()
                    End If
                End If
            Else
                If idx = 0 Then
                    If bHasHdw = True Then
                        goLoops(iUnit, iLoop).AssignOutputDevA(iMod, idev, iType)
                    End If
                Else
                    If bHasHdw = True Then
                        goLoops(iUnit, iLoop).AssignOutputDevB(iMod, idev, iType)
                    End If
                End If
            End If
            ' Only the last of the three saves carries the caller's Flush; the first two pass
            ' False. If the hardware call throws, none of the three is saved, and a throw from a
            ' later save leaves the earlier saves already issued.
            SaveDBValue(iUnit, iLoop, sMod, iMod, False)
            SaveDBValue(iUnit, iLoop, sDev, idev, False)
            SaveDBValue(iUnit, iLoop, sOT, iType, Flush)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpAssignment")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Database-only: the input type is stored under InputType, and the caller chooses whether to
    ''' flush.
    ''' </summary>
    Sub ChangeLoopInputType(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                        ByVal iValue As String, ByVal Flush As Boolean)
        Dim sTag As String = "InputType"
        Try
            SaveDBValue(iUnit, iLoop, sTag, iValue, Flush)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpInputType")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Input counterpart of ChangeLoopOutputAssignment. A loop has one input device here, so there
    ''' is no A/B slot, and the tags are fixed as InputModule, InputDevice and InputType.
    ''' </summary>
    Sub ChangeLoopInputAssignment(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                           ByVal iMod As Integer, ByVal idev As Integer, ByVal iType As Integer, ByVal Flush As Boolean)

        Dim sType As String = ""
        Dim sMod As String = "InputModule"
        Dim sDev As String = "InputDevice"
        Dim sIT As String = "InputType"
        Try

            ' As with outputs, module 255 releases the device and forces the stored device to 255
            ' and the type to 0, whatever the caller passed.
            If iMod = 255 Then
                idev = 255
                iType = 0
                If bHasHdw = True Then
                    goLoops(iUnit, iLoop).ReleaseInputDevice()
                End If
            Else
                If bHasHdw = True Then
                    goLoops(iUnit, iLoop).AssignInputDev(iMod, idev, iType)
                End If
            End If
            ' Same flush rule as the output assignment: only the InputType save honours the
            ' caller's Flush.
            SaveDBValue(iUnit, iLoop, sMod, iMod, False)
            SaveDBValue(iUnit, iLoop, sDev, idev, False)
            SaveDBValue(iUnit, iLoop, sIT, iType, Flush)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpInputAssignment")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Any nonzero iValue enables the alarm on the hardware, but iValue itself is saved unchanged.
    ''' A value of 2, for example, turns the alarm on and is stored as 2, not 1.
    ''' </summary>
    Sub ChangeAlarmABSEnable(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)

        Dim sTag As String = "ABSEnable"
        Dim bVal As Boolean

        Try
            'alarm values and activate alarm

            If iValue = 0 Then
                bVal = False
                If bHasHdw Then
                    goLoops(iUnit, iLoop).ABSEnable = False
                End If
            Else
                bVal = True
                If bHasHdw Then
                    goLoops(iUnit, iLoop).ABSEnable = True
                End If
            End If

            SaveDBValue(iUnit, iLoop, sTag, iValue, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmABSEnable")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as the enable setter: the hardware gets True for any nonzero value while the raw
    ''' integer is saved.
    ''' </summary>
    Sub ChangeAlarmABSAudible(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)

        Dim sTag As String = "ABSAudible"
        Dim bVal As Boolean
        Try
            If iValue = 0 Then
                bVal = False
                If bHasHdw Then
                    goLoops(iUnit, iLoop).ABSAudible = False
                End If
            Else
                bVal = True
                If bHasHdw Then
                    goLoops(iUnit, iLoop).ABSAudible = True
                End If
            End If

            SaveDBValue(iUnit, iLoop, sTag, iValue, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmABSAudible")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Clamps the requested absolute high limit before it is applied and saved. For loop type 6 it
    ''' is capped at the loop's OnModeScale, and it is then raised to at least the current absolute
    ''' low limit.
    ''' </summary>
    Sub ChangeAlarmABSHighLimit(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sTag As String = "ABSHigh"
        Dim sMode As String
        Dim fLow As Double
        Dim fhi As Double
        Dim iType As Integer

        Try

            ' The loop type and low limit are read only when hardware exists and the loop is
            ' Active. Otherwise iType and fLow stay 0, so the type-6 cap is skipped and the floor
            ' becomes 0, turning any negative request into 0.
            If bHasHdw And goLoops(iUnit, iLoop).Active = True Then
                'check if on mode and correct limits
                iType = goLoops(iUnit, iLoop).LoopType
                fLow = goLoops(iUnit, iLoop).ABSLowLimit

            End If
            sMode = UnitIni(iUnit).ControlMode
            ' The cap runs before the floor, so if OnModeScale is below the low limit, the low
            ' limit wins. With type 6, OnModeScale 100 and low 20, a request of 150 gives 100 and
            ' a request of 10 gives 20.
            If iType = 6 Then
                fhi = goLoops(iUnit, iLoop).OnModeScale
                If fValue > fhi Then
                    fValue = fhi
                End If
            End If
            If fValue < fLow Then
                fValue = fLow
            End If

            If bHasHdw Then
                goLoops(iUnit, iLoop).ABSHighLimit = fValue
            End If
            ' The clamped value, not the request, is what reaches both the hardware and the
            ' database.
            SaveDBValue(iUnit, iLoop, sTag, fValue, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmABSHighLimit")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Caps the requested absolute low limit at the current absolute high limit. With high 80, a
    ''' request of 90 is applied and stored as 80. The loop type read here plays no part in the
    ''' clamp.
    ''' </summary>
    Sub ChangeAlarmABSLowLimit(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sTag As String = "ABSLow"
        Dim fhi As Double
        Dim iType As Integer
        Dim sMode As String
        Try
            ' When there is no hardware or the loop is not Active, fhi stays 0. Any positive
            ' request is then stored as 0, while zero or negative requests pass through unchanged.
            If bHasHdw And goLoops(iUnit, iLoop).Active = True Then
                'check if on mode and correct limits
                iType = goLoops(iUnit, iLoop).LoopType
                fhi = goLoops(iUnit, iLoop).ABSHighLimit
            End If
            sMode = UnitIni(iUnit).ControlMode
            If fValue > fhi Then
                fValue = fhi
            End If

            If bHasHdw Then
                goLoops(iUnit, iLoop).ABSLowLimit = fValue
            End If
            SaveDBValue(iUnit, iLoop, sTag, fValue, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmLowLimit")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as the absolute enable: the hardware gets True for any nonzero value, and the raw
    ''' integer is stored under DEVEnable.
    ''' </summary>
    Sub ChangeAlarmDEVEnable(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)

        Dim sTag As String = "DEVEnable"
        Dim bVal As Boolean

        Try
            'alarm values and activate alarm

            If iValue = 0 Then
                bVal = False
                If bHasHdw Then
                    goLoops(iUnit, iLoop).DEVEnable = False
                End If
            Else
                bVal = True
                If bHasHdw Then
                    goLoops(iUnit, iLoop).DEVEnable = True
                End If
            End If

            SaveDBValue(iUnit, iLoop, sTag, iValue, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmDEVEnable")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same mapping for the audible flag: 0 turns it off, any other value turns it on, and the raw
    ''' value is saved.
    ''' </summary>
    Sub ChangeAlarmDEVAudible(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)

        Dim sTag As String = "DEVAudible"
        Dim bVal As Boolean

        Try
            'set the alarm values and activate alarm

            If iValue = 0 Then
                bVal = False
                If bHasHdw Then
                    goLoops(iUnit, iLoop).DEVAudible = False
                End If
            Else
                bVal = True
                If bHasHdw Then
                    goLoops(iUnit, iLoop).DEVAudible = True
                End If
            End If

            SaveDBValue(iUnit, iLoop, sTag, iValue, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmDEVAudible")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the absolute limits, the deviation limits are applied and saved without any clamping
    ''' against each other or against the loop type.
    ''' </summary>
    Sub ChangeAlarmDEVHighLimit(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim sTag As String = "DEVHigh"
        Try
            If bHasHdw Then
                goLoops(iUnit, iLoop).DEVHighLimit = fValue
            End If
            SaveDBValue(iUnit, iLoop, sTag, fValue, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmDEVHighLimit")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Stored under DEVLow with flush on, with no check against the deviation high limit.
    ''' </summary>
    Sub ChangeAlarmDEVLowLimit(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim sTag As String = "DEVLow"
        Try
            If bHasHdw = True Then
                goLoops(iUnit, iLoop).DEVLowLimit = fValue
            End If
            SaveDBValue(iUnit, iLoop, sTag, fValue, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmDEVLowLimit")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Resets every trace slot of one unit in gAlmActive: the four alarm flags go off, the four
    ''' state fields go to 0 and Lpnum goes to 255. GetActiveAlarms relies on this reset because it
    ''' only sets flags and never clears them.
    ''' </summary>
    Sub ClearActiveAlarms(ByVal iunit As Integer)
        Dim i As Integer

        Try
            'set all values 
            i = 0
            For i = 0 To TRACES_PER_UNIT - 1
                gAlmActive(iunit, i).ABSHigh = False
                gAlmActive(iunit, i).ABSLow = False
                gAlmActive(iunit, i).DEVHigh = False
                gAlmActive(iunit, i).DEVLow = False
                gAlmActive(iunit, i).Lpnum = 255
                gAlmActive(iunit, i).ABHiState = 0
                gAlmActive(iunit, i).ABLoState = 0
                gAlmActive(iunit, i).DvHiState = 0
                gAlmActive(iunit, i).DvLoState = 0
            Next i

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ClearActiveAlrms")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds gAlmActive from the stored current alarms for each of units 0 to 3 whose controller
    ''' is Active. Entries for inactive units are left exactly as they were.
    ''' </summary>
    Sub GetActiveAlarms()
        'gets all active alarms from file
        Dim Dt As DataTable
        Dim ic As Integer
        Dim lp As Integer
        Dim skey As Integer
        Dim lpcnt As Integer
        Dim tempAr() As MultiLoopController.RalmeVo.Globals.AlarmStruct
        Dim s1 As String
        Dim findtext As String
        Try

            Dt = New DataTable
            ic = 0
            lp = 0
            skey = 0
            lpcnt = 0
            ReDim tempAr(0)
            For ic = 0 To 3
                If objController(ic).Active = True Then
                    ClearActiveAlarms(ic)
                    ' The returned value is used as the number of entries GetFileCurAlarms placed
                    ' in tempAr. A count of zero or less leaves the unit in its cleared state.
                    lpcnt = GetFileCurAlarms(ic, 200, tempAr)
                    ' The branch for more than one entry and the branch for exactly one perform
                    ' the same matching; a loop from 0 to lpcnt-1 would also cover a count of one.
                    If lpcnt > 1 Then
                        For skey = 0 To lpcnt - 1
                            ' Each entry's Lpnum is used directly as the second index into
                            ' gAlmActive. A value outside that array throws, and because the Try
                            ' wraps the whole unit loop, the units after it are then not
                            ' processed.
                            lp = tempAr(skey).Lpnum
                            s1 = ""
                            s1 = tempAr(skey).Description
                            findtext = "Deviation Low Error"
                            ' Matching is a case-insensitive substring search, and a nonzero InStr
                            ' position counts as True. A description that contains several phrases
                            ' sets several flags, and flags for the same loop add up across
                            ' entries. For example, "absolute high error" on loop 3 of unit 1 sets
                            ' gAlmActive(1, 3).ABSHigh.
                            If InStr(s1, findtext, CompareMethod.Text) Then
                                gAlmActive(ic, lp).DEVLow = True
                            End If
                            findtext = "Deviation High Error"
                            If InStr(s1, findtext, CompareMethod.Text) Then
                                gAlmActive(ic, lp).DEVHigh = True
                            End If
                            findtext = "Absolute Low Error"
                            If InStr(s1, findtext, CompareMethod.Text) Then
                                gAlmActive(ic, lp).ABSLow = True
                            End If
                            findtext = "Absolute High Error"
                            If InStr(s1, findtext, CompareMethod.Text) Then
                                gAlmActive(ic, lp).ABSHigh = True
                            End If

                        Next
                    ElseIf lpcnt > 0 Then
                        ' Single-entry path: the same four phrase checks as in the loop above,
                        ' applied to tempAr(0) alone.
                        lp = tempAr(0).Lpnum
                        s1 = ""
                        s1 = tempAr(0).Description
                        findtext = "Deviation Low Error"
                        If InStr(s1, findtext, CompareMethod.Text) Then
                            gAlmActive(ic, lp).DEVLow = True
                        End If
                        findtext = "Deviation High Error"
                        If InStr(s1, findtext, CompareMethod.Text) Then
                            gAlmActive(ic, lp).DEVHigh = True
                        End If
                        findtext = "Absolute Low Error"
                        If InStr(s1, findtext, CompareMethod.Text) Then
                            gAlmActive(ic, lp).ABSLow = True
                        End If
                        findtext = "Absolute High Error"
                        If InStr(s1, findtext, CompareMethod.Text) Then
                            gAlmActive(ic, lp).ABSHigh = True
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetActiveAlrms")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    Sub ChangeLoopType(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                        ByVal iValue As String, ByVal Flush As Boolean)

        Dim sTag As String = "LoopType"

        Try
            ' As with the other setters, the loop type is saved with or without hardware.
            If bHasHdw = True Then
                ' Non-numeric strings skip the hardware but are still saved. IsNumeric guards the
                ' numeric comparison that follows, so that the string-to-number conversion cannot
                ' fail.
                If IsNumeric(iValue) Then
                    ' Types 8 and 9 are saved to the database but never pushed to the live loop.
                    ' Any other numeric type replaces the loop's type and clears its
                    ' SerialConfigFile.
                    If Not (iValue = 8 Or iValue = 9) Then
                        goLoops(iUnit, iLoop).LoopType = CInt(iValue)
                        goLoops(iUnit, iLoop).SerialConfigFile = ""
                    End If
                End If
            End If
            SaveDBValue(iUnit, iLoop, sTag, iValue, Flush)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLoopType")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Sets gLoopFormat to 1 for every trace of units 0 through 3. Nothing is read from or written
    ''' to the database here.
    ''' </summary>
    Sub SetDefaultValues()
        Dim ic As Integer
        Dim lp As Integer
        Try

            For ic = 0 To 3
                For lp = 0 To TRACES_PER_UNIT - 1
                    gLoopFormat(ic, lp) = 1
                Next
            Next

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SetDefaultValues")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Stored under the tag Primary1. The hardware gets False only for 0 and True for any other
    ''' value, while the raw iValue is saved with flush on.
    ''' </summary>
    Sub ChangePrimary(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)

        Dim sTag As String = "Primary1"
        Try

            If bHasHdw = True Then
                If iValue = 0 Then
                    goLoops(iUnit, iLoop).Primary = False
                Else
                    goLoops(iUnit, iLoop).Primary = True
                End If
            End If

            SaveDBValue(iUnit, iLoop, sTag, iValue, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPrimary")
            If EvLogger Is Nothing Then Exit Sub
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.B310Controller, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub
End Module
End Namespace
