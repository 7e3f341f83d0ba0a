' File helpers that copy, delete and check for files, plus per-unit routines that count active
' loops, copy UnitIni settings onto the objController entry and store a pump total flow rate. Each
' routine runs inside Try. A failure ends in a message box and, when EvLogger is set, an event-log
' entry. SendUnitIniToDLL differs: it only logs. Functions start from False or zero, so a caught
' error leaves that default as the result.
Option Strict Off
Option Explicit On
Imports System.IO
Namespace RalmeVo
Partial Module Module1

    '---------------------------------------------------------------------------------------
    ' Procedure : Function myFileCopy
    ' Date      : 04APR02
    ' Purpose   : Copies a file to new destination
    '---------------------------------------------------------------------------------------
    Public Function myFileCopy(ByVal sPath As String, ByVal sDest As String) As Boolean

        ' Stays False unless both the copy and the flush of the destination finish without
        ' throwing.
        myFileCopy = False
        Try
            FileCopy(sPath, sDest)
            FlushFileToDisk(sDest)
            myFileCopy = True
        Catch ex As Exception
            ' Any failure is reported here, and the function returns False instead of throwing.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-myFileCopy")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' Procedure : Function DeleteFile
    ' Date      : 04APR02
    ' Purpose   : Deletes a file . Requires full pathname
    '---------------------------------------------------------------------------------------
    Public Function DeleteFile(ByVal sPath As String) As Boolean

        DeleteFile = False
        Try
            ' Kill also accepts wildcard patterns, so a path with * or ? may remove several files.
            ' A path that matches nothing throws and returns False.
            Kill(sPath)
            DeleteFile = True
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-DeleteFile")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Function

    '---------------------------------------------------------------------------------------
    ' Procedure : Function DoesFileExist
    ' Date      : 06Aug02
    ' Purpose   : Checks to see if a particular file is on the hard disk.
    '---------------------------------------------------------------------------------------
    Public Function DoesFileExist(ByVal sPath As String) As Boolean

        DoesFileExist = False
        Try
            ' Dir returns the first matching name or an empty string, so any match counts as
            ' existing, including a wildcard match. The call also resets the search that a later
            ' argument-free Dir call would continue.
            If Dir(sPath, FileAttribute.Normal) = "" Then
            Else
                DoesFileExist = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-DoesFileExist")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Function

    '---------------------------------------------------------------------------------------
    ' Procedure : Function GetNumLoops
    ' Date      : 09AUG02
    ' Purpose   : Returns the number of active loops for a given unit
    '---------------------------------------------------------------------------------------
    Public Function GetNumLoops(ByVal iUnit As Integer) As Integer

        Dim i As Integer
        Dim bLoopActive As Boolean
        Dim pCount As Integer
        Dim sSection As String

        sSection = "Active"

        Try
            ' Loops 0 through TRACES_PER_UNIT - 1 of row iUnit are counted. Without hardware every
            ' loop counts as inactive, so the result is 0. Active is read into a Boolean, so any
            ' nonzero value counts; for example, loops stored as 1, 0, 1 give 2.
            pCount = 0
            ' Scroll through loops
            For i = 0 To TRACES_PER_UNIT - 1
                'Determine if loop i is active
                If bHasHdw Then bLoopActive = goLoops(iUnit, i).Active Else bLoopActive = False
                'if loop is "active", increment count
                If bLoopActive Then pCount += 1
            Next i
            ' On an exception this line is skipped and the function returns its default of 0.
            GetNumLoops = pCount
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetNumLoops")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Function

    '---------------------------------------------------------------------------------------
    ' Procedure : Sub SendUnitIniToDLL
    ' Date      : 09AUG02
    ' Purpose   : This sub will transfer certain parameters to the dll. 
    '---------------------------------------------------------------------------------------
    Public Sub SendUnitIniToDLL(ByVal iUnit As Integer)

        Try
            ' Fields are copied one at a time in this order. An exception on one leaves the
            ' earlier fields updated and the later ones unchanged.
            objController(iUnit).UnitType = UnitIni(iUnit).UnitType
            objController(iUnit).MixTotalFlow = CDbl(UnitIni(iUnit).MixFlow)
            objController(iUnit).GasMixMode = UnitIni(iUnit).GasMixMode
            objController(iUnit).GasMixCycleTime = UnitIni(iUnit).GasMixCycleTime
            objController(iUnit).GasMixOffTime = UnitIni(iUnit).GasMixOffTime
            objController(iUnit).ControllerMode = UnitIni(iUnit).ControlMode
            ' The integer flag maps to a Boolean: 0 unlocks, and any other value, such as 1 or -1,
            ' locks.
            If UnitIni(iUnit).OITLocked = 0 Then
                objController(iUnit).OITLocked = False
            Else
                objController(iUnit).OITLocked = True
            End If

        Catch ex As Exception
            ' Failures here raise no message box and reach only the event log, and only when
            ' EvLogger is set.
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : ChangePumpTotalTo0
    ' Date      : 9/6/2006
    '---------------------------------------------------------------------------------------
    Public Sub ChangePumpTotalTo0(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim sData As String
        Dim sSection As String
        sSection = "TotalFlowRate"
        Try
            sData = CStr(fValue)
            ' The flushed database write comes first, so if it throws, the loop keeps its old
            ' PumpTotalFlowRate. goLoops is written whether or not bHasHdw is set.
            SaveDBValue(iUnit, iLoop, sSection, CStr(fValue), True)
            goLoops(iUnit, iLoop).PumpTotalFlowRate = fValue

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPumpTotalTo0")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrException, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub
End Module
End Namespace
