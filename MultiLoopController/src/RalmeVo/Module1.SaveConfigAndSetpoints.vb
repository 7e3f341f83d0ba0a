' Saves one unit's configuration to a text file and applies single-value changes to loop settings.
' SaveConfigFile builds the whole file in memory from UnitIni, MainIni, goLoops and gAlmShut, then
' hands it to WriteTextFile. GetString pulls a value back out of such text by its label, and
' ReadTextFile loads a file's text for it. The Change methods update the shared goLoops entry only
' when bHasHdw is set, then always store the value through SaveDBValue; the Pump variants delegate
' to the general ones. Each method catches exceptions in its own handlers, shows them in a message
' box and logs them when EvLogger is set.
Option Strict Off
Option Explicit On

Imports MultiLoopController.RalmeVo
Imports System.Runtime.InteropServices
Imports System.IO
Imports B310CTRL

Namespace RalmeVo
Partial Module Module1


    ''' <summary>
    ''' Writes one unit's settings as sections: [QUAVOVEX], [Unit], one [LoopNN] per trace, then
    ''' [END]. Each line ends in CR LF, which GetString needs to find where a value ends.
    ''' </summary>
    Public Sub SaveConfigFile(ByVal sFile As String, _
                       ByVal iUnit As Integer, ByVal PrgBar As System.Windows.Forms.ProgressBar)
        'PURPOSE: Save the current System Configuration
        '         to a file


        Try
            ' This first check only warns when the file is already there; leaving the method in
            ' that case is done by the second check below.
            If Dir(sFile) = "" Then
                'file does not exist
            Else
                MsgBox("File Already Exists!!!" & vbCrLf, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, "ERROR:Saving Configuration File")
            End If
        Catch bad As Exception
            ' Errors from the existence check are only logged, with no message box, and the save
            ' goes on to the second block.
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        End Try

        Try
            Dim tmp As String = ""
            ' Holds one string per trace. They are filled in the loop and joined in index order
            ' afterwards, so the [LoopNN] sections appear in trace order before [END].
            Dim aSections(TRACES_PER_UNIT - 1) As String
            Dim X As Integer

            If Dir(sFile) = "" Then
            Else
                MsgBox("Filename Already Exists!!!", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, "ERROR-Saving File")
                Exit Sub
            End If

            ' The whole file is accumulated in tmp and written once at the end, so nothing reaches
            ' disk if building a section throws.
            tmp = "[QUAVOVEX]" & vbCr & vbLf
            '[Unit]
            tmp = tmp & "[Unit]" & vbCr & vbLf
            tmp = tmp & "UnitName=" & UnitIni(iUnit).UnitName & vbCr & vbLf
            tmp = tmp & "UnitType=" & UnitIni(iUnit).UnitType & vbCr & vbLf
            tmp = tmp & "ControlMode=" & UnitIni(iUnit).ControlMode & vbCr & vbLf
            ' Language and SampleTime come from MainIni rather than UnitIni, so every unit's file
            ' carries the same global values.
            tmp = tmp & "Language=" & MainIni.Language & vbCr & vbLf
            tmp = tmp & "SampleTime=" & MainIni.SampleTime & vbCr & vbLf
            ' Progress starts at 0 and advances one PerformStep per trace. It is forced to 100
            ' before writing and reset to 0 after.
            PrgBar.Value = 0
            For X = 0 To (TRACES_PER_UNIT - 1)
                PrgBar.PerformStep()
                ' Keeps the loop number two digits wide: X=0 gives [Loop01], X=8 gives [Loop09],
                ' and X=9 gives [Loop10].
                If X > 8 Then
                    aSections(X) = ("[Loop" & CStr(X + 1) & "]" & vbCr & vbLf)
                Else
                    aSections(X) = ("[Loop0" & CStr(X + 1) & "]" & vbCr & vbLf)
                End If
                aSections(X) = aSections(X) & "LoopName=" & goLoops(iUnit, X).LpName & vbCr & vbLf
                aSections(X) = aSections(X) & "Setpoint=" & goLoops(iUnit, X).SetPoint & vbCr & vbLf
                aSections(X) = aSections(X) & "Units=" & goLoops(iUnit, X).Units & vbCr & vbLf
                aSections(X) = aSections(X) & "DispNum=" & goLoops(iUnit, X).DisplayNumber & vbCr & vbLf
                ' Boolean flags are written as 1 or 0, not True or False, here and for every other
                ' flag in the section.
                If goLoops(iUnit, X).Active Then
                    aSections(X) = (aSections(X) & "Active=1" & vbCr & vbLf)
                Else
                    aSections(X) = (aSections(X) & "Active=0" & vbCr & vbLf)
                End If
                aSections(X) = aSections(X) & "AuxOutAction=" & goLoops(iUnit, X).AuxOutAction & vbCr & vbLf
                aSections(X) = aSections(X) & "AuxOutputDevice=" & goLoops(iUnit, X).AuxOutputDevice & vbCr & vbLf
                aSections(X) = aSections(X) & "AuxOutputModule=" & goLoops(iUnit, X).AuxOutputModule & vbCr & vbLf
                aSections(X) = aSections(X) & "AuxOutType=" & goLoops(iUnit, X).AuxOutType & vbCr & vbLf
                aSections(X) = aSections(X) & "CalFlowRate=" & goLoops(iUnit, X).PumpCalFlowRate & vbCr & vbLf
                aSections(X) = aSections(X) & "CalSpanGain=" & goLoops(iUnit, X).CalSpanGain & vbCr & vbLf
                aSections(X) = aSections(X) & "CascadeFrom=" & goLoops(iUnit, X).CascadeFrom & vbCr & vbLf
                If goLoops(iUnit, X).CascadeEnable Then
                    aSections(X) = (aSections(X) & "CascadeEnable=1" & vbCr & vbLf)
                Else
                    aSections(X) = (aSections(X) & "CascadeEnable=0" & vbCr & vbLf)
                End If
                aSections(X) = aSections(X) & "CascadeGain=" & goLoops(iUnit, X).CascadeGain & vbCr & vbLf
                If goLoops(iUnit, X).CascLinear Then
                    aSections(X) = (aSections(X) & "CascadeLinear=1" & vbCr & vbLf)
                Else
                    aSections(X) = (aSections(X) & "CascadeLinear=0" & vbCr & vbLf)
                End If
                aSections(X) = aSections(X) & "CascadeHiLim=" & goLoops(iUnit, X).CascadeHiLim & vbCr & vbLf
                aSections(X) = aSections(X) & "CascadeLoLim=" & goLoops(iUnit, X).CascadeLoLim & vbCr & vbLf
                aSections(X) = aSections(X) & "CascadeOffset=" & goLoops(iUnit, X).CascadeOffset & vbCr & vbLf
                ' Each loop section repeats the ControlMode label also used in [Unit]. GetString
                ' stops at the first match in the text it is given, so a lookup over the whole
                ' file returns the [Unit] value.
                aSections(X) = aSections(X) & "ControlMode=" & goLoops(iUnit, X).ControlMode & vbCr & vbLf
                aSections(X) = aSections(X) & "DeadBand=" & goLoops(iUnit, X).DeadBand & vbCr & vbLf
                aSections(X) = aSections(X) & "DecimalPlaces=" & goLoops(iUnit, X).DecimalPlaces & vbCr & vbLf
                aSections(X) = aSections(X) & "DispHighLimit=" & goLoops(iUnit, X).DisplayHighLimit & vbCr & vbLf
                aSections(X) = aSections(X) & "DispLowLimit=" & goLoops(iUnit, X).DisplayLowLimit & vbCr & vbLf
                aSections(X) = aSections(X) & "DGain=" & goLoops(iUnit, X).DGain & vbCr & vbLf
                If goLoops(iUnit, X).EnableCalibration Then
                    aSections(X) = aSections(X) & "EnableCalibration=1" & vbCr & vbLf
                Else
                    aSections(X) = aSections(X) & "EnableCalibration=0" & vbCr & vbLf
                End If
                aSections(X) = aSections(X) & "IGain=" & goLoops(iUnit, X).IGain & vbCr & vbLf
                aSections(X) = aSections(X) & "InputDevice=" & goLoops(iUnit, X).InputDevice & vbCr & vbLf
                aSections(X) = aSections(X) & "InputModule=" & goLoops(iUnit, X).InputModule & vbCr & vbLf
                aSections(X) = aSections(X) & "InputOffset=" & goLoops(iUnit, X).InputOffset & vbCr & vbLf
                aSections(X) = aSections(X) & "InputType=" & goLoops(iUnit, X).InputType & vbCr & vbLf
                aSections(X) = aSections(X) & "LoopType=" & goLoops(iUnit, X).LoopType & vbCr & vbLf
                If goLoops(iUnit, X).mAmp0To20 Then
                    aSections(X) = aSections(X) & "mAmp0To20=1" & vbCr & vbLf
                Else
                    aSections(X) = aSections(X) & "mAmp0To20=0" & vbCr & vbLf
                End If
                aSections(X) = aSections(X) & "NormConst=" & goLoops(iUnit, X).NormConst & vbCr & vbLf
                aSections(X) = aSections(X) & "OutputAction=" & goLoops(iUnit, X).OutputAction & vbCr & vbLf
                aSections(X) = aSections(X) & "OutputADevice=" & goLoops(iUnit, X).OutputADevice & vbCr & vbLf
                aSections(X) = aSections(X) & "OutputBDevice=" & goLoops(iUnit, X).OutputBDevice & vbCr & vbLf
                aSections(X) = aSections(X) & "OutputModuleA=" & goLoops(iUnit, X).OutputModuleA & vbCr & vbLf
                aSections(X) = aSections(X) & "OutputModuleB=" & goLoops(iUnit, X).OutputModuleB & vbCr & vbLf
                aSections(X) = aSections(X) & "OutputMult=" & goLoops(iUnit, X).OutputMult & vbCr & vbLf
                aSections(X) = aSections(X) & "OutputTypeA=" & goLoops(iUnit, X).OutputTypeA & vbCr & vbLf
                aSections(X) = aSections(X) & "OutputTypeB=" & goLoops(iUnit, X).OutputTypeB & vbCr & vbLf
                ' OutputPercent and RawInput are always written as 0, not as the loop's current
                ' readings.
                aSections(X) = aSections(X) & "OutputPercent=" & 0 & vbCr & vbLf
                aSections(X) = aSections(X) & "PGain=" & goLoops(iUnit, X).PGain & vbCr & vbLf
                If goLoops(iUnit, X).Primary Then
                    aSections(X) = aSections(X) & "Primary1=1" & vbCr & vbLf
                Else
                    aSections(X) = aSections(X) & "Primary1=0" & vbCr & vbLf
                End If
                aSections(X) = aSections(X) & "PumpAsgn=" & goLoops(iUnit, X).PumpAssign & vbCr & vbLf
                aSections(X) = aSections(X) & "PWMPeriod=" & goLoops(iUnit, X).PWMPeriod & vbCr & vbLf
                aSections(X) = aSections(X) & "RawInput=" & 0 & vbCr & vbLf
                aSections(X) = aSections(X) & "Sensitivity=" & goLoops(iUnit, X).Sensitivity & vbCr & vbLf
                aSections(X) = aSections(X) & "SetptHighLimit=" & goLoops(iUnit, X).SPHighLimit & vbCr & vbLf
                aSections(X) = aSections(X) & "SetptLowLimit=" & goLoops(iUnit, X).SPLowLimit & vbCr & vbLf
                aSections(X) = aSections(X) & "TotalFlowRate=" & goLoops(iUnit, X).PumpTotalFlowRate & vbCr & vbLf
                aSections(X) = aSections(X) & "ZeroStandard=" & goLoops(iUnit, X).ZeroStandard & vbCr & vbLf
                aSections(X) = aSections(X) & "ABSLow=" & goLoops(iUnit, X).ABSLowLimit & vbCr & vbLf
                aSections(X) = aSections(X) & "ABSHigh=" & goLoops(iUnit, X).ABSHighLimit & vbCr & vbLf
                If goLoops(iUnit, X).ABSEnable Then
                    aSections(X) = aSections(X) & "ABSEnable=1" & vbCr & vbLf
                Else
                    aSections(X) = aSections(X) & "ABSEnable=0" & vbCr & vbLf
                End If
                If goLoops(iUnit, X).ABSAudible Then
                    aSections(X) = aSections(X) & "ABSAudible=1" & vbCr & vbLf
                Else
                    aSections(X) = aSections(X) & "ABSAudible=0" & vbCr & vbLf
                End If
                aSections(X) = aSections(X) & "DEVLow=" & goLoops(iUnit, X).DEVLowLimit & vbCr & vbLf
                aSections(X) = aSections(X) & "DEVHigh=" & goLoops(iUnit, X).DEVHighLimit & vbCr & vbLf
                If goLoops(iUnit, X).DEVEnable Then
                    aSections(X) = aSections(X) & "DEVEnable=1" & vbCr & vbLf
                Else
                    aSections(X) = aSections(X) & "DEVEnable=0" & vbCr & vbLf
                End If
                If goLoops(iUnit, X).DEVAudible Then
                    aSections(X) = aSections(X) & "DEVAudible=1" & vbCr & vbLf
                Else
                    aSections(X) = aSections(X) & "DEVAudible=0" & vbCr & vbLf
                End If
                ' ShutDown comes from gAlmShut, indexed by the same unit and trace as goLoops,
                ' rather than from the loop object.
                aSections(X) = aSections(X) & "ShutDown=" & gAlmShut(iUnit, X) & vbCr & vbLf
                Dim sTag() As String
                Dim sVal() As String
                ' ReDim(5) gives six slots, 0 to 5; only 0 to 4 are filled and written.
                ReDim sTag(5)
                ReDim sVal(5)
                sTag(0) = "TrendPosition="
                sTag(1) = "TrendColor="
                sTag(2) = "TrendHigh="
                sTag(3) = "TrendLow="
                sTag(4) = "TrendSampleRate="
                ' The trend settings are fixed literals, the same for every loop, and are not
                ' taken from loop state.
                sVal(0) = "255"
                sVal(1) = "255"
                sVal(2) = "100"
                sVal(3) = "0"
                sVal(4) = "30"
                aSections(X) = (aSections(X) & sTag(0) & sVal(0) & vbCr & vbLf)
                aSections(X) = (aSections(X) & sTag(1) & sVal(1) & vbCr & vbLf)
                aSections(X) = (aSections(X) & sTag(2) & sVal(2) & vbCr & vbLf)
                aSections(X) = (aSections(X) & sTag(3) & sVal(3) & vbCr & vbLf)
                aSections(X) = (aSections(X) & sTag(4) & sVal(4) & vbCr & vbLf)
            Next X
            For X = 0 To (TRACES_PER_UNIT - 1)
                tmp = (tmp & aSections(X))
            Next X
            tmp = (tmp & "[END]" & vbCr & vbLf)
            PrgBar.Value = 100
            ' Passing True makes WriteTextFile call FlushFileToDisk once the file is closed.
            WriteTextFile(sFile, tmp, True)
            PrgBar.Value = 0
            Exit Sub
        Catch bad As Exception
            ' Covers failures while building the text; a failure before WriteTextFile leaves no
            ' file. WriteTextFile reports its own errors, so those do not arrive here.
            MsgBox(bad.Message & vbCrLf & vbCrLf & bad.StackTrace, _
                    MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, _
                    "ERROR:Module1-SaveConfigFile")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        Finally

        End Try
    End Sub

    'Returns value assigned by label
    Function GetString(ByVal sStream As String, _
                       ByVal sLabel As String) As String
        ' Scans label=value lines from the start of the text. The text from the current position
        ' up to the next "=" must equal sLabel exactly; otherwise the scan jumps past the next CR
        ' LF. For "A=1" CrLf "B=2" CrLf with label B: "A" fails, iPos moves to 6, "B" matches, and
        ' the value "2" runs up to the CR at 9.
        Dim sLine As String
        Dim sData As String
        Dim sLookFor As String
        Dim iIndex As Integer
        Dim iPos As Integer
        Dim iLastPos As Integer

        sLine = ""
        sData = ""
        sLookFor = "="
        ' Positions are 1-based, as InStr and Mid$ expect.
        iPos = 1
        iIndex = 0
        iLastPos = 0

        Try
            sData = sStream
            Do While iPos < Len(sData)
                iIndex = InStr(iPos, sData, sLookFor)
                If iIndex <> 0 Then
                    ' sLine is all the text from iPos to the "=". A match therefore needs iPos at
                    ' the start of a line holding only label=value; any section header lines
                    ' before it become part of sLine.
                    sLine = Mid$(sData, iPos, iIndex - iPos)
                    If sLine = sLabel Then
                        'Skip the equal sign
                        iPos = iIndex + 1
                        'Find the next carriage return
                        iIndex = InStr(iPos, sData, vbCr)
                        sLine = Mid$(sData, iPos, iIndex - iPos)
                        ' The first match ends the scan, so when a label appears more than once
                        ' the earliest one wins.
                        Exit Do
                    Else
                        ' Not this label: the next line is tried, and "No match" is returned
                        ' only when no label matches.
                        sLine = "No match"
                        'Bump past the next carriage return
                        iPos = iIndex
                        ' Searching from iPos + 1 finds the CR that ends the current line.
                        iIndex = InStr(iPos + 1, sData, vbCr)
                        If iIndex <> 0 Then
                            ' Adding 2 steps over the CR and the LF that SaveConfigFile writes
                            ' after it. A lone CR would start the next comparison one character
                            ' into the following line.
                            iPos = iIndex + 2
                        Else
                            ' The last label had no line end: the text is done.
                            Exit Do
                        End If
                    End If
                Else
                    ' No "=" remains. The result is then "No match" if at least one label was
                    ' tried, or "" if none was.
                    Exit Do
                End If
            Loop
        Catch bad As Exception
            MsgBox(bad.Message & vbCrLf & vbCrLf & bad.StackTrace, _
                    MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, _
                    "ERROR:Module1-GetString")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        Finally
        End Try

        ' An empty stream never enters the loop, so the result is "".
        GetString = sLine

    End Function

    ''' <summary>
    ''' Returns the whole file as one string, or "" when the path does not exist.
    ''' </summary>
    Function ReadTextFile(ByVal sPath As String) As String

        Dim sTxt As String
        Dim SR As StreamReader

        Try
            If Not File.Exists(sPath) Then
                ReadTextFile = ""
                Exit Function
            End If
            ' Create an instance of StreamReader to read from a file.
            SR = New StreamReader(sPath)

            ' Read the stream to a string.
            sTxt = SR.ReadToEnd()

            ' Closing releases the file handle so the same file can be written again later.
            SR.Close()

        Catch bad As Exception
            MsgBox(bad.Message & vbCrLf & vbCrLf & bad.StackTrace, _
                MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, _
                "ERROR:Module1-ReadTextFile")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        Finally

        End Try

        ' After an exception sTxt was never assigned, so the function returns Nothing rather than
        ' "".
        ReadTextFile = sTxt

    End Function

    ''' <summary>
    ''' StreamWriter(path) creates the file or overwrites an existing one, using UTF-8 encoding.
    ''' </summary>
    Public Sub WriteTextFile(ByVal sPath As String, ByVal sValue As String, ByVal Flush As Boolean)
        Dim SW As StreamWriter

        Try
            ' Create an instance of StreamWriter to write text to a file.
            SW = New StreamWriter(sPath)

            ' Write text
            SW.Write(sValue)

            ' The writer is closed before FlushFileToDisk, so all of its buffered text has been
            ' written out to the file first.
            SW.Close()

            If Flush Then
                FlushFileToDisk(sPath)
            End If
        Catch bad As Exception
            ' Errors are reported here and not passed up. SaveConfigFile therefore carries on and
            ' resets its progress bar even when the write failed.
            MsgBox(bad.Message & vbCrLf & vbCrLf & bad.StackTrace, _
                MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, _
                "ERROR:Module1-WriteTextFile")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' ChangeSetPoint catches its own exceptions, so errors from the setpoint change are reported
    ''' there.
    ''' </summary>
    Public Sub ChangePumpSetPoint(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Try
            ChangeSetPoint(iUnit, iLoop, fValue)
        Catch bad As Exception
            MsgBox(bad.Message & vbCrLf & vbCrLf & bad.StackTrace, _
                MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, _
                "ERROR:Module1-ChgPumpSetPoint")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Passes True as ChangeLoopName's fourth argument.
    ''' </summary>
    Public Sub ChangePumpLoopName(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal sValue As String)
        Try
            ChangeLoopName(iUnit, iLoop, sValue, True)

        Catch bad As Exception
            MsgBox(bad.Message & vbCrLf & vbCrLf & bad.StackTrace, _
                MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, _
                "ERROR:Module1-ChgPumpSetPoint")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        Finally
        End Try
    End Sub

    'Pump configuration changes
    Public Sub ChangePumpAsgn(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        ' Each tag passed to SaveDBValue matches the label that SaveConfigFile writes for the same
        ' setting.
        Dim sTag As String = "PumpAsgn"

        Try
            ' Without hardware only the stored value changes; goLoops keeps its old assignment.
            If bHasHdw Then
                goLoops(iUnit, iLoop).PumpAssign = iValue
            End If

            ' The value is stored as text, whether or not hardware is present.
            SaveDBValue(iUnit, iLoop, sTag, CStr(iValue), True)

        Catch bad As Exception
            MsgBox(bad.Message & vbCrLf & vbCrLf & bad.StackTrace, _
                MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, _
                "ERROR:Module1-ChgPumpAsgn")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        Finally
        End Try
    End Sub

    Public Sub ChangeSetPoint(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        ' Starts as the requested value, so without hardware the saved setpoint is exactly what
        ' was passed in.
        Dim mySetpoint As Double = fValue
        Dim sTag As String = "Setpoint"
        Try
            If bHasHdw Then
                goLoops(iUnit, iLoop).SetPoint = fValue
                ' Read back after assignment, so the stored value is whatever the loop object
                ' reports once it has been set.
                mySetpoint = goLoops(iUnit, iLoop).SetPoint
            End If
            ' Without hardware the requested setpoint is saved as it was passed in.
            SaveDBValue(iUnit, iLoop, sTag, CStr(mySetpoint), True)

        Catch bad As Exception
            MsgBox(bad.Message & vbCrLf & vbCrLf & bad.StackTrace, _
                MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, _
                "ERROR:Module1-ChgSetPoint")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        Finally
        End Try

    End Sub

    Public Sub ChangePumpControlMode(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        Try
            ChangeControlMode(iUnit, iLoop, iValue)

        Catch bad As Exception
            MsgBox(bad.Message & vbCrLf & vbCrLf & bad.StackTrace, _
                MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, _
                "ERROR:Module1-ChgPumpControlMode")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        Finally
        End Try
    End Sub

    Public Sub ChangeControlMode(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        Try
            ' Same pattern as ChangePumpAsgn: update the loop only with hardware, then always
            ' store the value under its config label.
            Dim sTag As String = "ControlMode"

            If bHasHdw Then
                goLoops(iUnit, iLoop).ControlMode = iValue
            End If

            SaveDBValue(iUnit, iLoop, sTag, CStr(iValue), True)

        Catch bad As Exception
            MsgBox(bad.Message & vbCrLf & vbCrLf & bad.StackTrace, _
                MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, _
                "ERROR:Module1-ChgControlMode")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        Finally
        End Try
    End Sub

    Public Sub ChangeLpEnableCalibration(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        Try
            Dim sTag As String = "EnableCalibration"

            If bHasHdw Then
                ' iValue is normalized only with hardware: 5 becomes 1 and -3 becomes 0. Without
                ' hardware, 5 is saved as "5".
                If iValue > 0 Then
                    goLoops(iUnit, iLoop).EnableCalibration = True
                    iValue = 1
                Else
                    goLoops(iUnit, iLoop).EnableCalibration = False
                    iValue = 0
                End If
            End If

            SaveDBValue(iUnit, iLoop, sTag, CStr(iValue), True)

        Catch bad As Exception
            MsgBox(bad.Message & vbCrLf & vbCrLf & bad.StackTrace, _
                MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, _
                "ERROR:Module1-ChgLpEnableCalib")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        Finally
        End Try
    End Sub

    Public Sub ChangePGain(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim sTag As String = "PGain"
        Try

            If bHasHdw Then
                goLoops(iUnit, iLoop).PGain = fValue
            End If

            ' CStr formats the double with the current culture's decimal separator, so the stored
            ' text can differ between machines.
            SaveDBValue(iUnit, iLoop, sTag, CStr(fValue), True)

        Catch bad As Exception
            MsgBox(bad.Message & vbCrLf & vbCrLf & bad.StackTrace, _
                MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, _
                "ERROR:Module1-ChgPGain")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltError, clsQUAVOVEXEventLogger.LogTargets.ltDatabase, bad.Message + bad.StackTrace)
            End If
        Finally
        End Try
    End Sub

End Module
End Namespace
