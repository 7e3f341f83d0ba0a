' Gathers Win32 interop declarations for shutdown privileges, the shell, sound volume and file
' flushing, alongside helpers that fix form geometry, read a settings file and push one loop's
' configuration into the shared goLoops array. SendDBtoDLL reads a string table by fixed slot
' numbers. It assigns the input and output devices first, then copies tuning, cascade and limit
' values onto the loop object and records a display format in gLoopFormat. Every helper catches
' its own exceptions, shows them in a message box and logs them through EvLogger when that logger
' exists, so callers only see a default or partly applied result.
Option Strict On
Option Explicit On
Imports System
Imports System.Runtime.Remoting
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports System.Data.OleDb
Imports System.Math
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.ComponentModel.Design
Imports B310CTRL

Namespace RalmeVo
Partial Module Module1
    Public Const VERSION As String = "Revision B.00.0006"

    ''' <summary>
    ''' Uses the ANSI entry point. It takes a root path string and returns a drive type code.
    ''' </summary>
    Declare Function GetDriveType Lib "kernel32" Alias "GetDriveTypeA" (ByVal nDrive As String) As Integer


    ''' <summary>
    ''' Flags combine with Or: EWX_REBOOT Or EWX_FORCE gives 6, a forced restart.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="ExitWindowsEx")>
    Public Function ExitWindowsEx(ByVal Flags As Integer, ByVal Reason As Integer) As Boolean
    End Function
    ''' <summary>
    ''' The usual sequence for enabling a privilege is to open the token of GetCurrentProcess with
    ''' TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY (32 Or 8 = 40), fill a LUID with
    ''' LookupPrivilegeValue, pass it to AdjustTokenPrivileges, then release the token with
    ''' CloseHandle.
    ''' </summary>
    <DllImport("Advapi32.dll", EntryPoint:="OpenProcessToken")>
    Public Function OpenProcessToken(ByVal ProcHandle As Integer, ByVal DesiredAccess As Integer, ByRef TokenHandle As Integer) As Boolean
    End Function
    <DllImport("Advapi32.dll", EntryPoint:="AdjustTokenPrivileges")>
    Public Function AdjustTokenPrivileges(ByVal TokenHandle As Integer, ByVal DisableAll As Integer, ByRef NewState As TOKEN_PRIVILEGES, ByVal Bufferlen As Integer, ByVal PrevState As Integer, ByVal ReturnLen As Integer) As Boolean
    End Function
    <DllImport("Advapi32.dll", EntryPoint:="LookupPrivilegeValue")>
    Public Function LookupPrivilegeValue(ByVal SystemName As String, ByVal Name As String, ByRef PLuid As LUID) As Boolean
    End Function
    <DllImport("Kernel32.dll", EntryPoint:="CloseHandle")>
    Public Function CloseHandle(ByVal handle As Integer) As Boolean
    End Function
    <DllImport("Kernel32.dll", EntryPoint:="GetCurrentProcess")>
    Public Function GetCurrentProcess() As Integer
    End Function
    <DllImport("Shell32.dll", EntryPoint:="ShellExecute")>
    Public Function ShellExecute(ByVal WndHandle As Integer, ByVal Operation As String, ByVal File As String, ByVal Params As String, ByVal Directory As String, ByVal Show As Integer) As Integer
    End Function
    <DllImport("Kernel32.dll", EntryPoint:="FlushFileBuffers")>
    Public Function FlushFileBuffers(ByVal Handle As Integer) As Boolean
    End Function
    Public Const EWX_REBOOT As Integer = 2
    Public Const EWX_FORCE As Integer = 4
    Public Const TOKEN_ADJUST_PRIVILEGES As Integer = 32

    ''' <summary>
    ''' Holds a 64-bit identifier as two 32-bit halves, low part first, matching the native field
    ''' order.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure LUID
        Public LowPart As Integer
        Public HighPart As Integer
    End Structure

    ''' <summary>
    ''' Holds a single LUID and attribute pair inline, so PrivilegeCount should be 1 and Attributes
    ''' should be SE_PRIVILEGE_ENABLED to switch the privilege on.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure TOKEN_PRIVILEGES
        Public PrivilegeCount As Integer
        Public theLuid As LUID
        Public Attributes As Integer
    End Structure
    Public Const TOKEN_QUERY As Integer = 8
    Public Const SE_PRIVILEGE_ENABLED As Integer = 2
    Public Const SW_SHOWNORMAL As Integer = 1
    Public Const INVALID_HANDLE_VALUE As Integer = -1

    <DllImport("winmm.dll", EntryPoint:="PlaySound")>
    Public Function PlaySound(ByVal Name As String, ByVal hMod As Integer, ByVal Flags As Integer) As Integer
    End Function
    <DllImport("winmm.dll", EntryPoint:="auxSetVolume")>
    Public Function auxSetVolume(ByVal DeviceNum As Integer, ByVal Volume As Integer) As Integer
    End Function
    ''' <summary>
    ''' The volume value packs the left channel in the low 16 bits and the right channel in the high
    ''' 16 bits.
    ''' </summary>
    <DllImport("winmm.dll", EntryPoint:="waveOutSetVolume")>
    Public Function waveOutSetVolume(ByVal DeviceNum As Integer, ByVal Volume As Integer) As Integer
    End Function

    ''' <summary>
    ''' Gives the main screen a fixed 800 by 472 size at (-2, 74) with no maximize or minimize
    ''' buttons.
    ''' </summary>
    Public Sub PositionScreen(ByRef oForm As Form)
        Try
            Dim iTemp As Integer
            iTemp = 0

            oForm.Width = 800
            oForm.Height = 472
            oForm.Left = -2
            oForm.Top = 74
            oForm.MaximizeBox = False
            oForm.MinimizeBox = False
            ' Manual placement makes the Left and Top values set above apply when the form is
            ' shown, instead of a default position.
            oForm.StartPosition = FormStartPosition.Manual
            oForm.WindowState = FormWindowState.Normal
            oForm.AllowDrop = False


        Catch er As Exception
            MsgBox(er.Message & vbNewLine & vbNewLine & er.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-PositionScreen")
            ' The exception is swallowed here, and the form keeps whatever properties were set
            ' before the failure.
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.Events, er.Message & er.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same as PositionScreen, but the window is 796 by 476 at (2, 40).
    ''' </summary>
    Public Sub PositionDialog(ByVal oForm As Form)
        Try
            Dim iTemp As Integer

            iTemp = 0

            oForm.Width = 796
            oForm.Height = 476
            oForm.Left = 2
            oForm.Top = 40
            oForm.MaximizeBox = False
            oForm.MinimizeBox = False
            oForm.StartPosition = FormStartPosition.Manual
            oForm.WindowState = FormWindowState.Normal
            oForm.AllowDrop = False

        Catch er As Exception
            MsgBox(er.Message & vbNewLine & vbNewLine & er.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-PositionDialog")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.Events, er.Message & er.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Loads the configuration of loop iLoop on unit iUnit from a string table sConfig indexed by
    ''' fixed slot numbers. Every value goes through CInt, CSng or CBool, so non-numeric text throws
    ''' and stops the remaining assignments.
    ''' </summary>
    Public Sub SendDBtoDLL(ByVal iUnit As Integer, ByVal iLoop As Integer)
        Try
            Dim sConfig(60) As String
            Dim iTemp As Integer
            Dim iAddr As Integer
            Dim iDev As Integer
            Dim iType As Integer

            iAddr = 0
            iTemp = 0

            ' Fills slots 0 through 59 with "255". Slot 60 stays Nothing and is never read.
            For iTemp = 0 To 59
                sConfig(iTemp) = "255"
            Next iTemp

            goLoops(iUnit, iLoop).LpName = sConfig(1)

            iAddr = CInt(sConfig(22))
            iDev = CInt(sConfig(23))
            iType = CInt(sConfig(25))
            ' A type code of 0 or 255 leaves the input device unassigned. Any other code, such as
            ' 3, is cast to InType and assigned with the device from slot 23 and the address from
            ' slot 22.
            If iType = 255 Or iType = 0 Then 'one of the "do not use" values
            Else
                goLoops(iUnit, iLoop).AssignInputDev(iDev, iAddr, CType(iType, clsB310Loop.InType))
            End If

            ' Output A reads its address, device and type from slots 29, 31 and 34. Output B reads
            ' from the interleaved slots 30, 32 and 35.
            iAddr = CInt(sConfig(29))
            iDev = CInt(sConfig(31))
            iType = CInt(sConfig(34))
            If iType = 255 Or iType = 0 Then 'one of the "do not use" values
            Else
                goLoops(iUnit, iLoop).AssignOutputDevA(iDev, iAddr, CType(iType, clsB310Loop.OutType))
            End If

            iAddr = CInt(sConfig(30))
            iDev = CInt(sConfig(32))
            iType = CInt(sConfig(35))
            If iType = 255 Or iType = 0 Then 'one of the "do not use" values
            Else
                goLoops(iUnit, iLoop).AssignOutputDevB(iDev, iAddr, CType(iType, clsB310Loop.OutType))
            End If
            ' The auxiliary output reads slots 7, 8 and 9 and follows the same skip rule for 0 and
            ' 255.
            iAddr = CInt(sConfig(7))
            iDev = CInt(sConfig(8))
            iType = CInt(sConfig(9))
            If iType = 255 Or iType = 0 Then
            Else
                goLoops(iUnit, iLoop).AssignAuxOutDev(iDev, iAddr, CType(iType, clsB310Loop.OutType))
            End If

            ' CBool turns any nonzero numeric string, such as "255", into True and "0" into False.
            ' CSng("255") gives 255.0.
            goLoops(iUnit, iLoop).LpName = sConfig(1)
            goLoops(iUnit, iLoop).Units = sConfig(3)
            goLoops(iUnit, iLoop).CascadeFrom = CInt(sConfig(11))
            goLoops(iUnit, iLoop).CascadeGain = CSng(sConfig(12))
            goLoops(iUnit, iLoop).CascLinear = CBool(sConfig(13))
            goLoops(iUnit, iLoop).CascadeHiLim = CSng(sConfig(14))
            goLoops(iUnit, iLoop).CascadeLoLim = CSng(sConfig(15))
            goLoops(iUnit, iLoop).CascadeOffset = CSng(sConfig(16))
            goLoops(iUnit, iLoop).ControlMode = CType(CInt(sConfig(17)), clsB310Loop.ContMode)
            goLoops(iUnit, iLoop).DeadBand = CSng(sConfig(18))
            goLoops(iUnit, iLoop).DGain = CSng(sConfig(19))
            goLoops(iUnit, iLoop).EnableCalibration = CBool(sConfig(20))
            goLoops(iUnit, iLoop).IGain = CSng(sConfig(21))
            goLoops(iUnit, iLoop).LoopType = CType(CInt(sConfig(26)), clsB310Loop.LpType)
            goLoops(iUnit, iLoop).NormConst = CSng(sConfig(27))
            goLoops(iUnit, iLoop).OutputAction = CType(CInt(sConfig(28)), clsB310Loop.Action)
            goLoops(iUnit, iLoop).OutputMult = CSng(sConfig(33))
            goLoops(iUnit, iLoop).PGain = CSng(sConfig(37))
            goLoops(iUnit, iLoop).Primary = CBool(sConfig(38))
            goLoops(iUnit, iLoop).PWMPeriod = CInt(sConfig(39))
            goLoops(iUnit, iLoop).Sensitivity = CSng(sConfig(41))
            goLoops(iUnit, iLoop).SPHighLimit = CSng(sConfig(42))
            goLoops(iUnit, iLoop).SPLowLimit = CSng(sConfig(43))
            goLoops(iUnit, iLoop).SetPoint = CSng(sConfig(2))
            goLoops(iUnit, iLoop).InputOffset = CInt(sConfig(24))
            goLoops(iUnit, iLoop).CalSpanGain = CSng(sConfig(10))

            goLoops(iUnit, iLoop).ZeroStandard = CSng(sConfig(46))
            goLoops(iUnit, iLoop).Sensitivity = CSng(sConfig(41))
            ' Only an exact 1 selects the 0 to 20 mA range. For example, "255" gives False.
            If CInt(sConfig(47)) = 1 Then
                goLoops(iUnit, iLoop).mAmp0To20 = True
            Else
                goLoops(iUnit, iLoop).mAmp0To20 = False
            End If
            goLoops(iUnit, iLoop).Active = CBool(sConfig(6))

            ' gLoopFormat is indexed by the same unit and loop pair as goLoops.
            gLoopFormat(iUnit, iLoop) = CInt(sConfig(48))

        Catch er As Exception
            ' An exception here leaves the loop partly configured, with only the assignments made
            ' before the failing conversion applied.
            MsgBox(er.Message & vbNewLine & vbNewLine & er.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SendDBtoDLL")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.Events, er.Message & er.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text read from sFile, or an empty string when reading throws.
    ''' </summary>
    Public Function LoadIniFile(ByVal sFile As String) As String
        Dim sTheFile As String = ""
        Dim sTemp As String
        sTemp = ""

        Try
            ' A missing file only produces a warning. The read below still runs, and any exception
            ' it raises is caught and turns the result into an empty string.
            If Dir(sFile) = "" Then
                MsgBox("Cannot Load file " & sFile & ".", MsgBoxStyle.Critical, "ERROR - LoadConfigFile")
            End If
            sTheFile = sFile
            sTemp = ReadTextFile(sTheFile)


        Catch er As Exception
            MsgBox(er.Message & vbNewLine & vbNewLine & er.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-LoadIniFile")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.Events, er.Message & er.StackTrace)
            sTemp = ""
        Finally
        End Try

        ' On success this holds exactly what ReadTextFile returned.
        Return sTemp

    End Function

End Module
End Namespace
