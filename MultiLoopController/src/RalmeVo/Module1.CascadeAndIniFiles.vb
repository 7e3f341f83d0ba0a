' Keeps per-loop cascade settings and the program's INI-style config files in step with each
' other. The ChangeCasc routines each set one cascade field on the live loop object in goLoops
' only when bHasHdw is set, then always pass the same value to SaveDBValue under a fixed key name,
' so the stored value is updated even without hardware. FillMainIni and FillUnitIni read
' NBSCTL.CFG and CONTROLn.CFG from WRITEDRIVE\Active. When the active file is missing they first
' copy a default file there and flush it. They then take the text after a section header and pull
' keys out with GetString into MainIni and UnitIni(i). SaveIniValue and SaveControlIniValue
' rewrite a single value by splicing the file text around it, and CreateNewINIFile writes a fresh
' main file; every routine catches its own exceptions, showing them in a message box and logging
' them through EvLogger when it exists.
Option Strict Off
Option Explicit On
Imports System
Imports System.IO
Imports System.Threading
Imports System.Runtime.CompilerServices
Imports B310CTRL

Namespace RalmeVo
Partial Module Module1

    ''' <summary>
    ''' Chooses the number of decimals from gLoopFormat for the given unit and loop: 0 to 4 select
    ''' F0 to F4, and any other value falls back to one decimal. For example, 3.14159 with format 2
    ''' gives "3.14". Formatting uses the current culture, so the decimal separator can be a comma.
    ''' If an exception is caught, the function result is never assigned and the caller gets
    ''' Nothing.
    ''' </summary>
    Function FormatDecimal(ByVal iunt As Integer, ByVal ilp As Integer, ByVal Num As Single) As String
        Dim bOptimize As Boolean
        Dim sResult As String

        sResult = ""
        bOptimize = False

        Try
            ' An out-of-range unit or loop index throws here and is handled by the Catch below.
            Select Case gLoopFormat(iunt, ilp)
                Case 0
                    sResult = Num.ToString("F0", System.Globalization.CultureInfo.CurrentCulture)
                Case 1
                    sResult = Num.ToString("F1", System.Globalization.CultureInfo.CurrentCulture)
                Case 2
                    sResult = Num.ToString("F2", System.Globalization.CultureInfo.CurrentCulture)
                Case 3
                    sResult = Num.ToString("F3", System.Globalization.CultureInfo.CurrentCulture)
                Case 4
                    sResult = Num.ToString("F4", System.Globalization.CultureInfo.CurrentCulture)
                Case Else
                    sResult = Num.ToString("F1", System.Globalization.CultureInfo.CurrentCulture)
            End Select
            FormatDecimal = sResult

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-FromatDecimal")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Writes SValue as the whole content of sFile through WriteTextFile; no return value is
    ''' assigned.
    ''' </summary>
    Function SaveIniFile(ByVal sFile As String, ByVal SValue As String) As String
        Dim sLFile As String = ""

        Try
            ' Dir returns an empty string when no normal file matches. The message is only a
            ' warning, because the write below still runs.
            If Dir(sFile, FileAttribute.Normal) = "" Then
                MsgBox("Invalid Filename!", MsgBoxStyle.Critical, "ERROR - SaveConfigFile")
            End If

            sLFile = sFile

            WriteTextFile(sLFile, SValue, True)

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SaveIniFile")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Sets the cascade low limit. The live loop is touched only in hardware mode, while the value
    ''' is always stored under "CascadeLowLimit".
    ''' </summary>
    Sub ChangeCascMinSet(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim StrName As String
        Try
            StrName = "CascadeLowLimit"


            If bHasHdw Then goLoops(iUnit, iLoop).CascadeLoLim = fValue
            ' CStr converts with the current culture, so the stored text of a fractional value
            ' follows the local decimal separator.
            SaveDBValue(iUnit, iLoop, StrName, CStr(fValue), True)

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascMinSet")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as the low limit, for the high limit stored under "CascadeHighLimit".
    ''' </summary>
    Sub ChangeCascMaxSet(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim StrName As String
        Try
            StrName = "CascadeHighLimit"

            'update the loop info
            If bHasHdw Then goLoops(iUnit, iLoop).CascadeHiLim = fValue
            SaveDBValue(iUnit, iLoop, StrName, CStr(fValue), True)

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascMaxSet")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Sets the cascade offset on the live loop in hardware mode and always stores it under
    ''' "CascadeOffset".
    ''' </summary>
    Sub ChangeCascOffset(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim StrName As String
        Try
            StrName = "CascadeOffset"

            If bHasHdw Then goLoops(iUnit, iLoop).CascadeOffset = fValue
            SaveDBValue(iUnit, iLoop, StrName, CStr(fValue), True)

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascOffset")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Sets the cascade gain on the live loop in hardware mode and always stores it under
    ''' "CascadeGain".
    ''' </summary>
    Sub ChangeCascGain(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim StrName As String
        Try
            StrName = "CascadeGain"

            If bHasHdw Then goLoops(iUnit, iLoop).CascadeGain = fValue
            SaveDBValue(iUnit, iLoop, StrName, CStr(fValue), True)

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascGain")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Records which source the loop cascades from, as a plain integer, both on the loop object and
    ''' in the database.
    ''' </summary>
    Sub ChangeCascFrom(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        Dim StrName, sValue As String
        Try
            StrName = "CascadeFrom"
            sValue = ""
            'update the loop info
            If bHasHdw Then goLoops(iUnit, iLoop).CascadeFrom = iValue

            sValue = CStr(iValue)

            'update database
            SaveDBValue(iUnit, iLoop, StrName, CStr(iValue), True)

        Catch excpt As Exception
            ' The message title here is the same one ChangeCascGain uses, so the log text alone
            ' does not tell the two routines apart.
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascGain")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Turns cascade on or off. Zero means off and any other value means on, so 2 enables the loop
    ''' but is saved as "2", not "1".
    ''' </summary>
    Sub ChangeCascEnable(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iFrom As Integer, ByVal iValue As Integer)
        Dim StrName, sValue As String
        Try
            StrName = "CascadeEnable"
            sValue = ""
            If iValue = 0 Then
                If bHasHdw Then goLoops(iUnit, iLoop).CascadeEnable = False
            Else
                If bHasHdw Then goLoops(iUnit, iLoop).CascadeEnable = True
            End If

            SaveDBValue(iUnit, iLoop, StrName, CStr(iValue), True)

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascEnable")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Maps iValue to a Boolean for the loop object the same way: zero is False, anything else
    ''' True. The database gets the raw integer.
    ''' </summary>
    Sub ChangeCascLinear(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        Dim StrName As String
        Dim bValue As Boolean
        Try
            bValue = False

            StrName = "CascadeLinear"

            If iValue = 0 Then
                bValue = False
            Else
                bValue = True
            End If

            If bHasHdw Then goLoops(iUnit, iLoop).CascLinear = bValue
            SaveDBValue(iUnit, iLoop, StrName, CStr(iValue), True)

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascLinear")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally

        End Try
    End Sub
    'This Subroutine does the actual reading from Ini file
    Sub FillMainIni()
        Dim x As String = ""
        Dim pPosition As Integer = 0
        Dim kPosition As String = ""
        Dim c As Integer = 0
        Dim xx As Object = ""
        Dim xlength As Integer = 0
        Dim y As String = ""
        Dim lpDefault As String = ""
        Dim Afile As String = ""
        Dim Dfile As String = ""
        Dim templen As Integer

        Try
            ' Loads the main settings. The active copy on WRITEDRIVE is preferred, and a missing
            ' one is replaced from the locked default before reading.
            Dfile = WRITEDRIVE & "Active\NBSCTL.CFG"

            ' Dir returns just the file name, upper-cased here so the test ignores case. An empty
            ' result means the file is absent.
            If UCase$(Dir(Dfile, FileAttribute.Normal)) <> "NBSCTL.CFG" Then
                MsgBox("Main INI file Not Found. Defaulting to Original Settings...", MsgBoxStyle.Critical, "ERROR-Loading INI File")
                FileCopy(AppPath & "Locked\NBSCTL.DEF", Dfile)
                FlushFileToDisk(Dfile)
            End If

            y = LoadIniFile(Dfile)

            xx = "[NBSMAIN]"  'this is the section for NBSCTL main settings

            ' InStr is 1-based and returns 0 when the section header is not found, so 0 ends the
            ' load.
            pPosition = InStr(y, CStr(xx))
            If pPosition = 0 Then
                MsgBox("Invalid Filename!", MsgBoxStyle.Critical, "ERROR - Main Section Not Found")
                Exit Sub
            End If
            'strip the section from the rest of the file contents

            templen = Len(y) - (pPosition + Len(xx) + 2)

            ' The section body starts two characters past the header to skip its CRLF. With the
            ' header at 1, Len 9 and Len(y) = 100, the start is 12 and templen is 88. That covers
            ' characters 12 to 99, so the file's last character is left out.
            If templen > 0 Then
                x = Mid(y, pPosition + Len(xx) + 2, templen)
            Else
                x = ""
            End If

            'now Localize
            MainIni.Language = GetString(x, "Language")

            ' GetString is taken to return the literal "No match" for an absent key, which falls
            ' back to English.
            If MainIni.Language = "No match" Then MainIni.Language = "English"

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-FillMainIni")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Loads CONTROLi.CFG for unit i into UnitIni(i). A missing file is created from gsDefFile,
    ''' while an existing one is checked by ValidateConfigFile first.
    ''' </summary>
    Sub FillUnitIni(ByVal i As Integer)  'general config ini
        Dim x As String = ""
        Dim pPosition As Integer = 0
        Dim kPosition As String = ""
        Dim c As Integer = 0
        Dim xx As Object = ""
        Dim xlength As Integer = 0
        Dim y As String = ""
        Dim lpDefault As String = ""
        Dim Afile As String = ""
        Dim Dfile As String = ""
        Dim templen As Integer
        Dim zz As String
        Dim k As Integer
        Dim ssp As String

        Try
            ' Blocks the calling thread for one second on every call, before the file is touched.
            System.Threading.Thread.Sleep(1000)

            Dfile = "CONTROL" & i & ".CFG"

            ' LoadingDefFlag is only ever set here, never cleared, so it marks that at least one
            ' unit started from the default file.
            If UCase$(Dir(WRITEDRIVE & "Active\" & Dfile, FileAttribute.Normal)) <> UCase$(Dfile) Then
                If Not LoadingDefFlag Then
                    LoadingDefFlag = True
                End If
                FileCopy(gsDefFile, WRITEDRIVE & "Active\" & Dfile)
                FlushFileToDisk(WRITEDRIVE & "Active\" & Dfile)
            Else
                'Make sure that all relevent strings in the file are present
                ValidateConfigFile(i)
            End If

            ' The file is reloaded after either branch, so the read sees the copied default or the
            ' validated file.
            y = LoadIniFile(WRITEDRIVE & "Active\" & Dfile)

            xx = "[CONTROLLER]" 'this is the section for the controller stuff

            pPosition = InStr(y, CStr(xx))
            If pPosition = 0 Then
                MsgBox("Config File Error", MsgBoxStyle.Critical, "ERROR - CONTROLLER Section Not Found")
                Exit Sub
            End If
            'strip the section from the rest of the file contents

            templen = Len(y) - (pPosition + Len(xx) + 2)

            ' Same section cut as in FillMainIni: body from two past the header to one short of
            ' the end of the file.
            If templen > 0 Then
                x = Mid(y, pPosition + Len(xx) + 2, templen)
            Else
                x = ""
            End If

            UnitIni(i).UnitName = GetString(x, "UnitName")
            UnitIni(i).ControlMode = GetString(x, "ControlMode")
            ' CInt and CSng throw on text that is not numeric, including "No match". The Catch
            ' then ends the load, and every field after the failing key keeps its previous value.
            UnitIni(i).UnitType = CInt(GetString(x, "UnitType"))
            UnitIni(i).CfgFileRev = GetString(x, "Revision")
            UnitIni(i).RecipeFile = GetString(x, "RecipeFile")
            UnitIni(i).AuxpHMode = CInt(GetString(x, "AuxpHMode"))
            UnitIni(i).VesselSize = CInt(GetString(x, "VesselSize"))

            UnitIni(i).GasMixMode = CInt(GetString(x, "GasMixMode"))
            UnitIni(i).AFSAddress = CInt(GetString(x, "AFSAddress"))
            UnitIni(i).ModbusAddress = CInt(GetString(x, "ModbusAddress"))
            UnitIni(i).LastLoopNumber = CInt(GetString(x, "LastLoopNumber"))

            UnitIni(i).MixFlow = CSng(GetString(x, "MixFlow"))
            UnitIni(i).OvlyMix = CInt(GetString(x, "OverlayMix"))
            UnitIni(i).OvlyTMFC = CInt(GetString(x, "OverlayTMFC"))
            UnitIni(i).GasMixCycleTime = CInt(GetString(x, "GasMixCycleTime"))
            UnitIni(i).GasMixOffTime = CInt(GetString(x, "GasMixOffTime"))

            UnitIni(i).CoolingMode = CInt(GetString(x, "CoolingMode"))
            UnitIni(i).FermOverlay = CInt(GetString(x, "FermOverlay"))
            UnitIni(i).MagneticDrive = CInt(GetString(x, "MagneticDrive"))
            UnitIni(i).ExhaustCondenser = CInt(GetString(x, "ExhaustCondenser"))
            UnitIni(i).OITLocked = CInt(GetString(x, "OITLocked"))

            ' ReDim with upper bound 4 gives five elements, 0 to 4, and discards any earlier
            ' values.
            ReDim UnitIni(i).TMFCOffset(4)
            ReDim UnitIni(i).TMFCCalGain(4)
            ReDim UnitIni(i).TMFCZeroStd(4)
            ' Index 0 reads the overlay keys (TMFCOvlOffset and so on) and 1 to 4 read TMFC1 to
            ' TMFC4. For k = 2 the keys are TMFC2Offset, TMFC2ZeroStd and TMFC2CalGain.
            For k = 0 To 4
                If k = 0 Then
                    zz = "Ovl"
                Else
                    zz = CStr(k)
                End If
                UnitIni(i).TMFCOffset(k) = CInt(GetString(x, "TMFC" & zz & "Offset"))
                UnitIni(i).TMFCZeroStd(k) = CSng(GetString(x, "TMFC" & zz & "ZeroStd"))
                UnitIni(i).TMFCCalGain(k) = CSng(GetString(x, "TMFC" & zz & "CalGain"))
            Next k

            ' Unlike the fields above, the two serial port keys are checked with IsNumeric, so a
            ' missing or non-numeric value becomes 0 instead of aborting the load.
            ssp = GetString(x, "SSpHPort")
            If IsNumeric(ssp) Then
                UnitIni(i).SSpHPort = CInt(ssp)
            Else
                UnitIni(i).SSpHPort = 0
            End If

            ssp = GetString(x, "SSDOPort")
            If IsNumeric(ssp) Then
                UnitIni(i).SSDOPort = CInt(ssp)
            Else
                UnitIni(i).SSDOPort = 0
            End If

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-FillUnitIni")
            If Not EvLogger Is Nothing Then _
                    EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Replaces the value of Sitem in the main config file. If the active file is absent, the
    ''' locked default file is read and written back in its place.
    ''' </summary>
    Sub SaveIniValue(ByVal Sitem As String, ByVal sNewValue As String)
        Dim sLFile As String = ""
        Dim x As String = ""
        Dim pPosition As Integer = 0
        Dim kPosition As String = ""
        Dim c As Integer = 0
        Dim xx As Object = ""
        Dim xlength As Integer = 0
        Dim test As String = ""
        Dim flen As Integer = 0
        Dim y As String = ""
        Dim lpDefault As String = ""
        Dim Dfile As String = ""
        Dim [Stop] As String = ""
        Dim Sbottom As String = ""
        Dim Smid As String = ""
        Dim Snew As String = ""
        Dim cFile As String = ""
        Dim aFile As String = ""
        Dim lLen As Integer = 0
        Dim lLngDir As Integer = 0
        Dim sFile As String = ""

        Try
            Dfile = WRITEDRIVE & "Active\NBSCTL.CFG"
            If UCase$(Dir(Dfile, FileAttribute.Normal)) <> "NBSCTL.CFG" Then
                Dfile = AppPath & "Locked\NBSCTL.DEF"
            End If

            y = LoadIniFile(Dfile)

            xx = Sitem
            ' Matches the first place Sitem appears anywhere in the text, not only at a line
            ' start. An earlier key or value that contains the same text is hit first.
            pPosition = InStr(y, CStr(xx))
            If pPosition = 0 Then
                MsgBox(xx & " not found.", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
                Exit Sub
            End If

            ' The value starts at the first "=" at or after the match, and ends at the next CRLF
            ' found below. A value on the last line with no trailing CRLF cannot be saved.
            pPosition = InStr(pPosition, y, "=")
            If pPosition = 0 Then
                MsgBox("= not found")
                Exit Sub
            End If

            cFile = vbCrLf

            c = InStr(pPosition, y, cFile)
            If c = 0 Then
                MsgBox("Invalid Filename!", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
                Exit Sub
            End If

            ' Splits the text into everything before "=", the old "=value", and the rest from the
            ' CRLF on. For y = "A=1",CRLF,"B=2",CRLF and Sitem "B": the match is at 6, "=" at 7
            ' and CRLF at 9, so [Stop] is "A=1",CRLF,"B", Smid is "=2" and Sbottom is the final
            ' CRLF. Saving "9" gives "A=1",CRLF,"B=9",CRLF.
            [Stop] = Mid(y, 1, pPosition - 1)
            Smid = Mid(y, pPosition, c - pPosition)
            Sbottom = Mid(y, c, Len(y) - (Len([Stop]) + Len(Smid)))

            Snew = "=" & sNewValue
            aFile = [Stop] & Snew & Sbottom

            WriteTextFile(Dfile, aFile, True)

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SaveINIValue")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Same splice as SaveIniValue, applied to CONTROLn.CFG for the given unit.
    ''' </summary>
    Sub SaveControlIniValue(ByVal Unit As Integer, ByVal Sitem As String, ByVal sNewValue As String)
        Dim sLFile As String = ""
        Dim x As String = ""
        Dim pPosition As Integer = 0
        Dim kPosition As String = ""
        Dim c As Integer = 0
        Dim xx As Object = ""
        Dim xlength As Integer = 0
        Dim test As String = ""
        Dim flen As Integer = 0
        Dim y As String = ""
        Dim lpDefault As String = ""
        Dim Dfile As String = ""
        Dim [Stop] As String = ""
        Dim Sbottom As String = ""
        Dim Smid As String = ""
        Dim Snew As String = ""
        Dim cFile As String = ""
        Dim aFile As String = ""
        Dim lLen As Integer = 0
        Dim lLngDir As Integer = 0
        Dim sFile As String = ""

        Try
            Dfile = "CONTROL" & Unit & ".CFG"

            ' Dfile is already upper case, so the comparison ignores case. A missing file is
            ' created from CONTROL.DEF in the locked folder, not from gsDefFile as FillUnitIni
            ' does.
            If UCase$(Dir(WRITEDRIVE & "Active\" & Dfile, FileAttribute.Normal)) <> Dfile Then
                FileCopy(AppPath & "Locked\CONTROL.DEF", WRITEDRIVE & "Active\" & Dfile)
                FlushFileToDisk(WRITEDRIVE & "Active\" & Dfile)
            End If

            y = LoadIniFile(WRITEDRIVE & "Active\" & Dfile)

            xx = Sitem
            pPosition = InStr(y, CStr(xx))
            If pPosition = 0 Then
                MsgBox(xx & " not found.", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
                Exit Sub
            End If

            pPosition = InStr(pPosition, y, "=")
            If pPosition = 0 Then
                MsgBox("= not found")
                Exit Sub
            End If

            cFile = vbCrLf

            c = InStr(pPosition, y, cFile)
            If c = 0 Then
                MsgBox("Invalid Filename!", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
                Exit Sub
            End If

            ' Same three-part split as SaveIniValue; only the text between "=" and the next CRLF
            ' changes.
            [Stop] = Mid(y, 1, pPosition - 1)
            Smid = Mid(y, pPosition, c - pPosition)
            Sbottom = Mid(y, c, Len(y) - (Len([Stop]) + Len(Smid)))

            Snew = "=" & sNewValue
            aFile = [Stop] & Snew & Sbottom

            WriteTextFile(WRITEDRIVE & "Active\" & Dfile, aFile, True)

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SaveINIValue")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Writes a main config file holding only the [NBSMAIN] section with four default keys, closed
    ''' by an [END] line.
    ''' </summary>
    Sub CreateNewINIFile(ByVal sFile As String)
        Dim sTopof As String = ""
        Dim cFile As String = ""
        Dim bFile As String = ""
        Dim aFile As String = ""

        Try
            aFile = "[NBSMAIN]" & vbCrLf
            aFile = aFile & "Language=English" & vbCrLf
            aFile = aFile & "SCADAMode=1" & vbCrLf
            aFile = aFile & "SCADACommPort=2" & vbCrLf
            aFile = aFile & "SCADATCPPort=2000" & vbCrLf

            bFile = aFile & "[END]" & vbCrLf

            ' The name is formed by dropping the last three characters of sFile, so NBSCTL.CFG is
            ' kept as NBSCTL.tmp. Kill then removes the original.
            If Dir(sFile, FileAttribute.Normal) = "" Then
            Else
                ' The old file is kept as a copy with the extension "tmp", as the history files are.
                cFile = Mid(sFile, 1, Len(sFile) - 3) & "tmp"
                FileCopy(sFile, cFile)
                Kill(sFile)

            End If

            ' In both branches the file is absent at this point, so SaveIniFile shows its "Invalid
            ' Filename!" message before it writes the new content.
            SaveIniFile(sFile, bFile)

        Catch excpt As Exception
            MsgBox(excpt.Message & ControlChars.CrLf & ControlChars.CrLf & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-CreateNewINIFile")
            If Not EvLogger Is Nothing Then _
              EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.LocalOnly, excpt.Message & excpt.StackTrace)
        Finally

        End Try
    End Sub

End Module
End Namespace
