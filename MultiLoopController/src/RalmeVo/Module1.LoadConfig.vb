' Loads one controller unit's settings from a sectioned text configuration file into the program's
' per-unit and per-loop storage. The whole file is read into one string. Each section is cut out
' with InStr from its own header up to the next header. The [CONTROLLER] section fills UnitIni for
' the unit. Each [LoopNN] section whose Active value is 1 has its keys copied one by one into
' SaveDBValue, and its setpoint and alarm limits go through the Change* routines. An early Return
' on a missing file or section skips the final error-message reset and alarm clearing. An
' exception caught by the inner handler still lets both run.
Imports System.Windows.Forms
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports B310CTRL

Namespace RalmeVo
Partial Module Module1


   ''' <summary>
   ''' sFile is the configuration path and iUnit indexes both goLoops and UnitIni. Prog is stepped
   ''' once per loop section and once more for each active loop, so its range must allow up to two
   ''' steps per loop.
   ''' </summary>
   Sub LoadConfigFile(ByVal sFile As String, ByVal iUnit As Integer, ByVal Prog As ProgressBar)
      Try
         Dim sNextSection As String
         Dim lStart, lEnd As Integer
         Dim sInfo, sSubString As String
         Dim sSearchString As Object
         Dim lInputDevice, lOutputDevice As Integer
         Dim lInput, lOutput As Integer
         Dim lInputType, lOutputType As Integer
         Dim sSectionData, sTempString As String
         Dim lActiveCount, lCount As Integer

         sSubString = ""
         lStart = 0
         sNextSection = ""
         lEnd = 0
         sSearchString = ""
         sInfo = ""
         sSectionData = ""
         lActiveCount = 0
         lCount = 0
         Try

            ' Dir returns an empty string when no file matches, so the routine stops here before
            ' any loop state has been touched.
            If Dir(sFile, vbNormal) = "" Then  'see whether file exists in the directory
               MsgBox("Cannot load file " & sFile & ".", MsgBoxStyle.Critical, "ERROR - LoadConfigFile")
               Return
            End If

            ' Every loop of the unit is set to LT_NONE before parsing starts. Loops that are
            ' inactive, or that are never reached because the load stopped early, are left with no
            ' loop type here.
            For lActiveCount = 0 To TRACES_PER_UNIT - 1
               goLoops(iUnit, lActiveCount).LoopType = clsB310Loop.LpType.LT_NONE
            Next lActiveCount

            'read in the controller parameters

            sInfo = ReadTextFile(sFile)

            sSearchString = "[CONTROLLER]"

            ' InStr is 1-based and returns 0 when the text is absent, which is why 0 is tested as
            ' "not found".
            lStart = InStr(sInfo, sSearchString)
            If lStart = 0 Then 'substring not found
               MsgBox("Cannot find section " & sSearchString & " in file " & sFile & ".", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
               Return
            End If

            sNextSection = "[Loop"
            ' The controller section ends at the first "[Loop" anywhere in the file. [CONTROLLER]
            ' must therefore come before every loop header, otherwise the length given to Mid
            ' below is negative and the resulting exception is handled by the inner Catch.
            lEnd = InStr(sInfo, sNextSection)
            If lEnd = 0 Then
               MsgBox("Did not find end of section.", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
               Return
            End If

            ' The cut runs from the "[" of [CONTROLLER] up to the character just before the first
            ' loop header.
            sSectionData = Mid(sInfo, lStart, lEnd - lStart)
            ' Only 8 characters are dropped, so the text still starts with "LER]" ahead of the
            ' keys.
            sSectionData = Mid(sSectionData, 9) ' remove "[CONTROL" from text
            sTempString = GetString(sSectionData, "UnitName")
            UnitIni(iUnit).UnitName = sTempString
            sTempString = GetString(sSectionData, "UnitType")
            ' CInt throws on non-numeric text, which abandons the rest of the load through the
            ' inner Catch.
            UnitIni(iUnit).UnitType = CInt(sTempString)
            sTempString = GetString(sSectionData, "ControlMode")
            UnitIni(iUnit).ControlMode = sTempString

            sTempString = GetString(sSectionData, "Language")


            ' lCount is zero-based while headers are one-based and padded to two digits. For
            ' example, lCount 0 gives "[Loop01]", lCount 8 gives "[Loop09]" and lCount 9 gives
            ' "[Loop10]", hence the test lCount > 8.
            For lCount = 0 To TRACES_PER_UNIT - 1
               Prog.PerformStep()
               If lCount > 8 Then
                  sSearchString = "[Loop" & CStr(lCount + 1) & "]"
               Else
                  sSearchString = "[Loop0" & CStr(lCount + 1) & "]"
               End If

               ' The search always starts at the beginning of the file, so the first matching
               ' header is used and each header must appear only once.
               lStart = InStr(sInfo, CStr(sSearchString))

               If lStart = 0 Then
                  'substring not found
                  MsgBox("Cannot find loop section for loop " & lCount & ".", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
                  Return
               End If

               ' lActiveCount is reused here as the zero-based index of the following loop. When
               ' lCount is the last loop, lActiveCount equals TRACES_PER_UNIT and the section ends
               ' at [END] instead of a further loop header.
               lActiveCount = lCount + 1
               If lActiveCount > TRACES_PER_UNIT - 1 Then
                  sNextSection = "[END]"
               ElseIf lActiveCount > 8 Then
                  sNextSection = "[Loop" & CStr(lActiveCount + 1) & "]"
               Else
                  sNextSection = "[Loop0" & CStr(lActiveCount + 1) & "]"
               End If
               ' If the next header appears earlier in the file than the current one, lEnd -
               ' lStart is negative and Mid throws. Loop sections must therefore be in ascending
               ' order.
               lEnd = InStr(sInfo, sNextSection)

               If lEnd = 0 Then
                  MsgBox("cannot find end of loop section.", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
                  Return
               End If

               sSectionData = Mid(sInfo, lStart, lEnd - lStart)

               ' A header such as "[Loop01]" is 8 characters long, so the two characters after it
               ' (for example a CR LF pair) are also removed.
               sSectionData = Mid(sSectionData, 11)  ' remove "[Loop n]" from text

               sTempString = GetString(sSectionData, "Active")

               ' Only a value equal to 1 loads the loop and any other number takes the inactive
               ' branch. Non-numeric text makes CInt throw, which ends the whole load at this
               ' loop.
               If CInt(sTempString) = 1 Then

                  sTempString = GetString(sSectionData, "LoopName")

                  ' Each value is stored as the raw text returned by GetString. The stored names
                  ' do not always match the file keys, for example "LoopName" is saved as
                  ' "Loopname".
                  SaveDBValue(iUnit, lCount, "Loopname", sTempString)

                  sTempString = GetString(sSectionData, "AuxOutAction")
                  SaveDBValue(iUnit, lCount, "AuxOutAction", sTempString)

                  sTempString = GetString(sSectionData, "AuxOutputDevice")
                  SaveDBValue(iUnit, lCount, "AuxOutputDevice", sTempString)
                  ' Each value is saved before it is converted. A non-numeric entry is therefore
                  ' already stored when CInt throws and stops the load.
                  lOutputDevice = CInt(sTempString)

                  sTempString = GetString(sSectionData, "AuxOutputModule")
                  SaveDBValue(iUnit, lCount, "AuxOutputModule", sTempString)
                  lOutput = CInt(sTempString)


                  sTempString = GetString(sSectionData, "AuxOutType")
                  SaveDBValue(iUnit, lCount, "AuxOutType", sTempString)
                  lOutputType = CInt(sTempString)
                  If lOutputType = 0 Or lOutputType = 255 Then
                  End If

                  sTempString = GetString(sSectionData, "CalSpanGain")
                  SaveDBValue(iUnit, lCount, "CalSpanGain", sTempString)

                  sTempString = GetString(sSectionData, "CascadeFrom")
                  SaveDBValue(iUnit, lCount, "CascadeFrom", sTempString)

                  sTempString = GetString(sSectionData, "CascadeGain")
                  SaveDBValue(iUnit, lCount, "CascadeGain", sTempString)


                  ' These file keys are renamed on save: CascadeHiLim becomes CascadeHighLimit and
                  ' CascadeLoLim becomes CascadeLowLimit.
                  sTempString = GetString(sSectionData, "CascadeHiLim")
                  SaveDBValue(iUnit, lCount, "CascadeHighLimit", sTempString)

                  sTempString = GetString(sSectionData, "CascadeLoLim")
                  SaveDBValue(iUnit, lCount, "CascadeLowLimit", sTempString)

                  sTempString = GetString(sSectionData, "CascadeLinear")
                  SaveDBValue(iUnit, lCount, "CascadeLinear", sTempString)

                  sTempString = GetString(sSectionData, "CascadeEnable")
                  ' The file's CascadeEnable value is read but "0" is always stored, so cascading
                  ' is off after every load.
                  SaveDBValue(iUnit, lCount, "CascadeEnable", "0")

                  sTempString = GetString(sSectionData, "CascadeOffset")
                  SaveDBValue(iUnit, lCount, "CascadeOffset", sTempString)

                  sTempString = GetString(sSectionData, "ControlMode")
                  SaveDBValue(iUnit, lCount, "ControlMode", sTempString)

                  sTempString = GetString(sSectionData, "DeadBand")
                  SaveDBValue(iUnit, lCount, "Deadband", sTempString)

                  sTempString = GetString(sSectionData, "DecimalPlaces")
                  SaveDBValue(iUnit, lCount, "DecimalPlaces", sTempString)
                  ' The decimal-place count is also kept in gLoopFormat, and it must be an integer
                  ' or the load stops here.
                  gLoopFormat(iUnit, lCount) = CInt(sTempString)

                  sTempString = GetString(sSectionData, "DGain")
                  SaveDBValue(iUnit, lCount, "DGain", sTempString)

                  sTempString = GetString(sSectionData, "EnableCalibration")
                  ' Only the exact text "1" enables calibration. A blank value, "true" or " 1" are
                  ' all stored as "0".
                  If sTempString = "1" Then
                     sTempString = "1"
                  Else
                     sTempString = "0"
                  End If
                  SaveDBValue(iUnit, lCount, "EnableCalibration", sTempString)

                  sTempString = GetString(sSectionData, "IGain")
                  SaveDBValue(iUnit, lCount, "IGain", sTempString)

                  sTempString = GetString(sSectionData, "InputOffset")
                  SaveDBValue(iUnit, lCount, "InputOffset", sTempString)

                  sTempString = GetString(sSectionData, "InputModule")
                  SaveDBValue(iUnit, lCount, "InputModule", sTempString)
                  lInput = CInt(sTempString)

                  sTempString = GetString(sSectionData, "InputType")
                  SaveDBValue(iUnit, lCount, "InputType", sTempString)
                  lInputType = CInt(sTempString)

                  sTempString = GetString(sSectionData, "InputDevice")
                  SaveDBValue(iUnit, lCount, "InputDevice", sTempString)
                  lInputDevice = CInt(sTempString)

                  sTempString = GetString(sSectionData, "LoopType")
                  SaveDBValue(iUnit, lCount, "LoopType", sTempString)

                  sTempString = GetString(sSectionData, "PumpAsgn")
                  SaveDBValue(iUnit, lCount, "PumpAsgn", sTempString)

                  sTempString = GetString(sSectionData, "NormConst")
                  SaveDBValue(iUnit, lCount, "NormConst", sTempString)


                  sTempString = GetString(sSectionData, "OutputAction")
                  SaveDBValue(iUnit, lCount, "OutputAction", sTempString)

                  sTempString = GetString(sSectionData, "OutputADevice")
                  SaveDBValue(iUnit, lCount, "OutputADevice", sTempString)
                  lOutputDevice = CInt(sTempString)

                  sTempString = GetString(sSectionData, "OutputModuleA")
                  SaveDBValue(iUnit, lCount, "OutputModuleA", sTempString)
                  lOutput = CInt(sTempString)

                  sTempString = GetString(sSectionData, "OutputTypeA")
                  SaveDBValue(iUnit, lCount, "OutputTypeA", sTempString)
                  lOutputType = CInt(sTempString)

                  sTempString = GetString(sSectionData, "OutputMult")
                  SaveDBValue(iUnit, lCount, "OutputMult", sTempString)


                  sTempString = GetString(sSectionData, "OutputBDevice")
                  SaveDBValue(iUnit, lCount, "OutputBDevice", sTempString)
                  lOutputDevice = CInt(sTempString)


                  sTempString = GetString(sSectionData, "OutputModuleB")
                  SaveDBValue(iUnit, lCount, "OutputModuleB", sTempString)
                  lOutput = CInt(sTempString)

                  sTempString = GetString(sSectionData, "OutputTypeB")
                  SaveDBValue(iUnit, lCount, "OutputTypeB", sTempString)
                  lOutputType = CInt(sTempString)

                  sTempString = GetString(sSectionData, "PGain")
                  SaveDBValue(iUnit, lCount, "PGain", sTempString)


                  sTempString = GetString(sSectionData, "Primary1")
                  SaveDBValue(iUnit, lCount, "Primary1", sTempString)

                  sTempString = GetString(sSectionData, "PWMPeriod")
                  SaveDBValue(iUnit, lCount, "PWMPeriod", sTempString)

                  sTempString = GetString(sSectionData, "Sensitivity")
                  SaveDBValue(iUnit, lCount, "Sensitivity", sTempString)

                  'get high set point limit
                  sTempString = GetString(sSectionData, "SetptHighLimit")
                  ' The high setpoint limit goes through ChangeSetHighLimit rather than
                  ' SaveDBValue. A missing or non-numeric value falls back to 1200.
                  If IsNumeric(sTempString) Then
                     ChangeSetHighLimit(iUnit, lCount, CSng(sTempString))
                  Else
                     ChangeSetHighLimit(iUnit, lCount, 1200)
                  End If
                  'get the low set point limit
                  sTempString = GetString(sSectionData, "SetptLowLimit")
                  ' The low setpoint limit falls back to 0 on the same numeric test. The high
                  ' limit is always set before the low one.
                  If IsNumeric(sTempString) Then
                     ChangeSetLowLimit(iUnit, lCount, CSng(sTempString))
                  Else
                     ChangeSetLowLimit(iUnit, lCount, 0)
                  End If

                  ' DispHighLimit and DispLowLimit are stored as DisplayHighLimit and
                  ' DisplayLowLimit.
                  sTempString = GetString(sSectionData, "DispHighLimit")
                  SaveDBValue(iUnit, lCount, "DisplayHighLimit", sTempString)

                  sTempString = GetString(sSectionData, "DispLowLimit")
                  SaveDBValue(iUnit, lCount, "DisplayLowLimit", sTempString)

                  sTempString = GetString(sSectionData, "ZeroStandard")
                  SaveDBValue(iUnit, lCount, "ZeroStandard", sTempString)

                  sTempString = GetString(sSectionData, "Setpoint")
                  SaveDBValue(iUnit, lCount, "Setpoint", sTempString)

                  sTempString = GetString(sSectionData, "Units")
                  SaveDBValue(iUnit, lCount, "Units", sTempString)

                  sTempString = GetString(sSectionData, "DispNum")
                  SaveDBValue(iUnit, lCount, "Dispnum", sTempString)

                  sTempString = GetString(sSectionData, "mAmp0To20")
                  SaveDBValue(iUnit, lCount, "mAmp0To20", sTempString)
                  sTempString = GetString(sSectionData, "CalFlowRate")
                  ' Both flow-rate totals are read but stored as "0", so each load starts them
                  ' from zero whatever the file holds.
                  SaveDBValue(iUnit, lCount, "CalFlowRate", "0")
                  sTempString = GetString(sSectionData, "TotalFlowRate")
                  SaveDBValue(iUnit, lCount, "TotalFlowRate", "0")

                  sTempString = GetString(sSectionData, "Active")
                  ' The text stored here is the file's own Active text, which has already passed
                  ' the CInt = 1 test.
                  SaveDBValue(iUnit, lCount, "Active", sTempString)
                  'agitator parameters
                  sTempString = GetString(sSectionData, "AgitBoostStart")
                  SaveDBValue(iUnit, lCount, "AgitBoostStart", sTempString)
                  sTempString = GetString(sSectionData, "AgitBoostInc")
                  SaveDBValue(iUnit, lCount, "AgitBoostInc", sTempString)
                  sTempString = GetString(sSectionData, "OnModeScale")
                  SaveDBValue(iUnit, lCount, "OnModeScale", sTempString)

                  ' This second step is taken only for active loops.
                  Prog.PerformStep()


                  sTempString = GetString(sSectionData, "ABSLow")
                  If IsNumeric(sTempString) Then
                     ' The absolute alarm limits follow the setpoint pattern: non-numeric text
                     ' gives 0 for the low limit and 1200 for the high limit.
                     ChangeAlarmABSLowLimit(iUnit, lCount, CSng(sTempString))
                  Else
                     ChangeAlarmABSLowLimit(iUnit, lCount, 0)
                  End If
                  sTempString = GetString(sSectionData, "ABSHigh")
                  If IsNumeric(sTempString) Then
                     ChangeAlarmABSHighLimit(iUnit, lCount, CSng(sTempString))
                  Else
                     ChangeAlarmABSHighLimit(iUnit, lCount, 1200)
                  End If

                  sTempString = GetString(sSectionData, "ABSEnable")
                  ' From here on, the ABS and DEV alarm flags and limits are saved unchanged under
                  ' their file key names.
                  SaveDBValue(iUnit, lCount, "ABSEnable", sTempString)

                  sTempString = GetString(sSectionData, "ABSAudible")
                  SaveDBValue(iUnit, lCount, "ABSAudible", sTempString)
                  sTempString = GetString(sSectionData, "DEVLow")
                  SaveDBValue(iUnit, lCount, "DEVLow", sTempString)
                  sTempString = GetString(sSectionData, "DEVHigh")
                  SaveDBValue(iUnit, lCount, "DEVHigh", sTempString)
                  sTempString = GetString(sSectionData, "DEVEnable")
                  SaveDBValue(iUnit, lCount, "DEVEnable", sTempString)
                  sTempString = GetString(sSectionData, "DEVAudible")
                  SaveDBValue(iUnit, lCount, "DEVAudible", sTempString)

                  sTempString = GetString(sSectionData, "ShutDown")
                  SaveDBValue(iUnit, lCount, "ShutDown", sTempString)

                  Dim aTemp(5) As String
                  ' The trend key names are used both to look up the file and, written out again,
                  ' as the stored names.
                  aTemp(0) = "TrendPosition"
                  aTemp(1) = "TrendColor"
                  aTemp(2) = "TrendHigh"
                  aTemp(3) = "TrendLow"
                  aTemp(4) = "TrendSampleRate"

                  sTempString = GetString(sSectionData, aTemp(0))
                  SaveDBValue(iUnit, lCount, "TrendPosition", sTempString)

                  sTempString = GetString(sSectionData, aTemp(1))
                  SaveDBValue(iUnit, lCount, "TrendColor", sTempString)

                  sTempString = GetString(sSectionData, aTemp(2))
                  SaveDBValue(iUnit, lCount, "TrendHigh", sTempString)

                  sTempString = GetString(sSectionData, aTemp(3))
                  SaveDBValue(iUnit, lCount, "TrendLow", sTempString)

                  sTempString = GetString(sSectionData, aTemp(4))
                  ' This is the last save of an active loop and, like the inactive branch below,
                  ' passes the extra True argument that no other call here uses.
                  SaveDBValue(iUnit, lCount, "TrendSampleRate", sTempString, True)

               Else 'not active
                  ' An inactive loop only has Active set to "0". Any other values already stored
                  ' for that loop are left as they were.
                  SaveDBValue(iUnit, lCount, "Active", "0", True)
               End If

            Next lCount
         Catch ex As Exception
            ' A failure in any loop shows the message and logs message and stack trace to the
            ' debug window when a logger exists. Loops already saved keep their new values and
            ' later loops are not processed.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ERROR - LoadConfigFile")
            If Not EvLogger Is Nothing Then
               EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.DbgMsg, clsQUAVOVEXEventLogger.LogTargets.DebugWnd, ex.Message + ex.StackTrace)
            End If
         End Try
         MainForm.ChangeErrorMsg(" ") 'added to reset error message because some msgs sent out do not reset when starting and aborting. Seems to be minor bug.

         ' Alarms are cleared after a completed load, or after an exception caught above, but not
         ' after the early Returns.
         ClearActiveAlarms(iUnit)
      Catch ex As Exception
         ' The outer handler catches failures outside the inner Try, including those from
         ' ChangeErrorMsg and ClearActiveAlarms. Its "LoadConfigFile2" title tells it apart from
         ' the inner handler's message.
         MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-LoadConfigFile2")
         If Not EvLogger Is Nothing Then
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.DbgMsg, clsQUAVOVEXEventLogger.LogTargets.DebugWnd, ex.Message + ex.StackTrace)
         End If
      Finally

      End Try
   End Sub

End Module


End Namespace
