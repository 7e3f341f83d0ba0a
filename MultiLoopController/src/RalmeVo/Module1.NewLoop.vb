' Gives a new loop its default settings, using setters that each change one loop or unit setting,
' and pulls one loop's block out of a unit's text. Each loop setter writes the value to the
' goLoops entry when bHasHdw is set. It then hands the value to SaveDBValue under a fixed section
' name, and a Flush flag says whether that write is flushed. CreateNewLoop drives the setters in
' sequence. GetLoopSection works only on the string it is given.
Option Strict Off
Option Explicit On
Namespace RalmeVo
Partial Module Module1

    Public Sub CreateNewLoop(ByVal iUnit As Integer, ByVal iLoop As Integer)

        ' The setters defined in this file catch their own exceptions, so a failure inside one of
        ' them does not stop the later defaults.
        Try
            ChangeAlarmABSAudible(iUnit, iLoop, 0)
            ChangeAlarmABSEnable(iUnit, iLoop, 0)
            ChangeAlarmABSLowLimit(iUnit, iLoop, 0)
            ChangeAlarmABSHighLimit(iUnit, iLoop, 100)
            ChangeAlarmDEVAudible(iUnit, iLoop, 0)
            ChangeAlarmDEVEnable(iUnit, iLoop, 0)
            ChangeAlarmDEVLowLimit(iUnit, iLoop, 0)
            ChangeAlarmDEVHighLimit(iUnit, iLoop, 100)
            ChangeCascFrom(iUnit, iLoop, -1)
            ChangeCascGain(iUnit, iLoop, 0)
            ChangeCascLinear(iUnit, iLoop, 0)
            ChangeCascMaxSet(iUnit, iLoop, 100)
            ChangeCascMinSet(iUnit, iLoop, 0)
            ChangeCascOffset(iUnit, iLoop, 0)
            ChangeCO2Multiplier(iUnit, iLoop, 100)
            ChangeControlMode(iUnit, iLoop, 0)
            ChangeDeadBand(iUnit, iLoop, 0)
            ChangeDecimalPlaces(iUnit, iLoop, 1)
            ChangeDspHighLimit(iUnit, iLoop, 100)
            ChangeDspLowLimit(iUnit, iLoop, 0)
            ' GasMixPeriod belongs to the whole unit, so creating any loop also resets the unit's
            ' period to 5000.
            ChangeGasMixPeriod(iUnit, 5000)
            ChangeIGain(iUnit, iLoop, 1)
            ChangePGain(iUnit, iLoop, 1)
            ChangeLoopInputType(iUnit, iLoop, "0", False)
            ChangeLoopOutputAction(iUnit, iLoop, "0")
            ChangeLoopOutputType(iUnit, iLoop, 0, "0", False)
            ChangeLoopOutputType(iUnit, iLoop, 1, "0", False)
            ChangeLoopOutputDevice(iUnit, iLoop, 0, "0")
            ChangeLoopOutputDevice(iUnit, iLoop, 1, "0")
            ChangeLoopOutputModule(iUnit, iLoop, 0, "0")
            ChangeLoopOutputModule(iUnit, iLoop, 1, "0")
            ChangeLoopType(iUnit, iLoop, "255", False)
            ChangeLpEnableCalibration(iUnit, iLoop, 0)
            ChangemAmp0To20(iUnit, iLoop, 0)
            ChangeNormConst(iUnit, iLoop, 100)
            ChangePrimary(iUnit, iLoop, 0)
            ChangePWMPeriod(iUnit, iLoop, 5000)
            ChangeSetHighLimit(iUnit, iLoop, 100)
            ChangeSetLowLimit(iUnit, iLoop, 0)
            ChangeSetPoint(iUnit, iLoop, 0)
            ChangeLoopName(iUnit, iLoop, "None", False)
            ChangeLoopUnits(iUnit, iLoop, "None")
            ' Marking the loop active comes last, with Flush on. GetNumLoops therefore counts the
            ' loop only after the other defaults are applied, and this final save is the one that
            ' flushes.
            ChangeLoopActive(iUnit, iLoop, 1, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-CreateNewLoop")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    Public Sub ChangeLoopName(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal sValue As String, ByVal Flush As Boolean)
        Dim sSection As String
        sSection = "Loopname"
        Try
            ' Without hardware the loop object is left alone, but the name is still saved. Flush
            ' is passed through, so a caller making several changes can flush only on the last
            ' one.
            If bHasHdw Then goLoops(iUnit, iLoop).LpName = sValue
            SaveDBValue(iUnit, iLoop, sSection, sValue, Flush)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpName")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub
    '6/27/2012
    Public Sub ChangeLoopUnits(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal sValue As String)
        Dim sSection As String
        sSection = "Units"
        Try
            If bHasHdw Then goLoops(iUnit, iLoop).Units = sValue

            ' Unlike ChangeLoopName, this setter always saves with flushing on.
            SaveDBValue(iUnit, iLoop, sSection, sValue, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLoopUnits")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    Public Sub ChangeLoopActive(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer, ByVal Flush As Boolean)
        Dim sData As String
        Dim sSection As String
        sSection = "Active"
        Try
            ' Active stays an integer here. GetNumLoops reads it as a Boolean, so any nonzero
            ' value counts the loop.
            If bHasHdw Then goLoops(iUnit, iLoop).Active = iValue

            sData = CStr(iValue)
            SaveDBValue(iUnit, iLoop, sSection, sData, Flush)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpActive")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    Public Sub ChangeCO2Multiplier(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim sData As String
        Dim sSection As String

        sSection = "OutputMult"
        Try
            ' Memory holds a Single while the database gets the Double's text, so the two can
            ' differ. For example, 0.1 becomes the nearest Single in memory but is stored as the
            ' text 0.1. CStr uses the current culture's decimal separator.
            If bHasHdw Then goLoops(iUnit, iLoop).OutputMult = CSng(fValue)
            sData = CStr(fValue)
            SaveDBValue(iUnit, iLoop, sSection, sData, True)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCO2Multiplier")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    Public Sub ChangeGasMixPeriod(ByVal iUnit As Integer, ByVal fValue As Double)
        Dim sSection As String
        sSection = "GasMixPeriod"
        Try
            ' CInt rounds halves to even, so 2500.5 gives 2500. Nothing is saved to the database
            ' here, so the period lives only in the objController entry.
            If bHasHdw Then objController(iUnit).GasMixPeriod = CInt(fValue)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgGasMixPeriod")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''====================================================================================================================================================================================
    Public Function GetLoopSection(ByVal sUnitSection As String, ByVal iLoop As Integer) As String
        Dim loopTag As String
        Dim sLoopSection As String = ""
        Dim iSectStart As Integer
        Dim iSectEnd As Integer
        Dim sSearch As String
        Try
            ' Tags are zero-padded to two digits: loop 3 gives [03] and loop 12 gives [12], so the
            ' tag is four characters for loops 0 to 99.
            If iLoop > 9 Then
                loopTag = "[" & CStr(iLoop) & "]"
            Else
                loopTag = "[0" & CStr(iLoop) & "]"
            End If
            iSectStart = InStr(sUnitSection, loopTag, CompareMethod.Binary)
            If iSectStart = 0 Then
                MsgBox("Invalid Filename!", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
                GoTo ErrorExit
            End If

            sSearch = "["
            ' The block ends at the next [ after the tag's own bracket. The last loop in the
            ' string therefore needs some following [, or it is reported as not found.
            iSectEnd = InStr(iSectStart + 1, sUnitSection, sSearch, CompareMethod.Binary)
            If iSectEnd = 0 Then
                MsgBox("Invalid Filename!", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
                GoTo ErrorExit
            End If

            ' Example: a tag at position 10 with the next [ at 30 gives the 20 characters at 10 to
            ' 29. Dropping the first six removes the four-character tag and the two characters
            ' after it, leaving 14.
            sLoopSection = Mid(sUnitSection, iSectStart, iSectEnd - iSectStart)
            sLoopSection = Mid(sLoopSection, 7) 'remove [01]

            Return sLoopSection
ErrorExit:
            ' Exit Function returns the function's own unassigned result, so a missing tag gives
            ' the caller Nothing rather than an empty string.
            Exit Function

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetLoopSection")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
        ' Reached only after a caught exception. It returns the empty string, or the slice cut
        ' before the failure.
        Return sLoopSection
    End Function

#Region "----------REPORT MACROS --------------"
#End Region

End Module
End Namespace
