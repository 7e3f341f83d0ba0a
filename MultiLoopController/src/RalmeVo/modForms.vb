' Keeps a shared form registry, two default-settings tables indexed by loop type, and the routines
' that move a controller unit between its two operating modes. SetFFormsRef fills the first empty
' slot of FForms, and CloseAllForms hides and empties the slots it visits, so a form is closed
' there only if it was registered through SetFFormsRef. ChangeToFerm and ChangeToCell walk the
' active loops of one unit. For each loop they narrow its setpoint and absolute alarm limits
' toward the table row for its loop type, load that row's gains, NormConst and DeadBand, call
' ChangeCascFrom with -1, and finally set the unit's OperatingMode. Each routine shows an
' exception in a message box and also writes it to EvLogger when that logger exists.
Imports B310CTRL

Namespace RalmeVo
Module modForms

    '*************** Main System declarations ****************

    Public Structure SYSTEMTIME
        Dim wYear As Short
        Dim wMonth As Short
        Dim wDayOfWeek As Short
        Dim wDay As Short
        Dim wHour As Short
        Dim wMinute As Short
        Dim wSecond As Short
        Dim wMilliseconds As Short
    End Structure

    Private Declare Function SetSystemTime Lib "kernel32" _
        (ByRef lpSystemTime As SYSTEMTIME) As Long

    ''' <summary>
    ''' ANSI profile (INI file) functions; for the Get variants the caller must pass
    ''' lpReturnedString as a string already at least nSize characters long, since the API writes
    ''' into that buffer and returns the count of characters copied.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" Alias _
       "GetPrivateProfileStringA" (ByVal lpApplicationName As _
       String, ByVal lpKeyName As String, ByVal lpDefault As _
       String, ByVal lpReturnedString As String, _
       ByVal nSize As Long, ByVal lpFileName As String) As Long


    Declare Function GetPrivateProfileSection Lib "kernel32" Alias _
        "GetPrivateProfileSectionA" (ByVal lpAppName As String, ByVal _
        lpReturnedString As String, ByVal nSize As Long, _
        ByVal lpFileName As String) As Long

    Declare Function WritePrivateProfileSection Lib "kernel32" Alias _
    "WritePrivateProfileSectionA" (ByVal lpAppName As String, _
    ByVal lpString As String, ByVal lpFileName As String) As Long

    Declare Function WritePrivateProfileString Lib "kernel32" Alias _
        "WritePrivateProfileStringA" (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, ByVal lpString As String, _
        ByVal lpFileName As String) As Long

    Declare Sub GetSystemTime Lib "kernel32" (ByRef lpSystemTime As _
    SYSTEMTIME)

    Declare Function GetSystemTimeAdjustment Lib "kernel32" (ByVal _
        lpTimeAdjustment As Long, ByVal lpTimeIncrement As Long, _
        ByVal lpTimeAdjustmentDisabled As Boolean) As Long

    Declare Function SetSystemTimeAdjustment Lib "kernel32" _
    (ByVal dwTimeAdjustment As Long, _
    ByVal bTimeAdjustmentDisabled As Boolean) As Long

    Public Event notify_geo1(ByVal x As Integer)

    ''' <summary>
    ''' Integer codes that are unique but not contiguous (0 to 12, 15, 20 to 26, 30, 50 to 53), so
    ''' code using them as array indices or loop bounds must not assume a dense range.
    ''' </summary>
    Public Const ISUMMARY As Integer = 0
    Public Const ICALIBRATION As Integer = 1
    Public Const ICASCADE As Integer = 2
    Public Const ITREND As Integer = 3
    Public Const IPUMP As Integer = 4
    Public Const IALMSUM As Integer = 5
    Public Const IALMSET As Integer = 6
    Public Const IALMCUR As Integer = 7
    Public Const IALMHIS As Integer = 8
    Public Const ISETUP1 As Integer = 9
    Public Const ISETUP2 As Integer = 10
    Public Const IGAUGE As Integer = 11
    Public Const ISTERIL As Integer = 12
    Public Const IHDW As Integer = 20
    Public Const ILPTYPE As Integer = 21
    Public Const ILIMITS As Integer = 22
    Public Const IGAINS As Integer = 23
    Public Const IINPUTS As Integer = 24
    Public Const IOUTPUTS As Integer = 25
    Public Const IGASMIX As Integer = 26
    Public Const ICIP As Integer = 15
    Public Const ICOMMON As Integer = 30
    Public Const ILRGCHARS As Integer = 50
    Public Const ISMLCHARS As Integer = 51
    Public Const INUMBERS As Integer = 52
    Public Const IALMMSG As Integer = 53

    Public CurrentForm As Object

    ''' <summary>
    ''' One default record per loop type; the mode-change routines treat SetHigh, SetLow, ABSHigh
    ''' and ABSLow as caps and copy the gains, NormConst and DeadBand as given.
    ''' </summary>
    Public Structure DefSetting
        Dim LoopType As Integer
        Dim ABSHigh As Double
        Dim ABSLow As Double
        Dim DEVHigh As Double
        Dim DEVLow As Double
        Dim SetHigh As Double
        Dim SetLow As Double
        Dim DispHigh As Double
        Dim DispLow As Double
        Dim PGain As Double
        Dim IGain As Double
        Dim DGain As Double
        Dim NormConst As Double
        Dim DeadBand As Double
    End Structure

    ''' <summary>
    ''' Declared with upper bound 20, so it has 21 slots, but SetFFormsRef and CloseAllForms only
    ''' visit indices 0 to 19.
    ''' </summary>
    Public FForms(20) As Form ' Forms Index Ref

    ''' <summary>
    ''' Indexed directly by a loop's LoopType, so valid loop types are 0 to 10; any other value
    ''' raises an index exception inside the mode-change routines.
    ''' </summary>
    Public CellSettings(10) As DefSetting
    Public FermSettings(10) As DefSetting

    ''' <summary>
    ''' Stores the form in the first empty slot among indices 0 to 19 and stops; if all twenty are
    ''' taken the form is not stored and no error is raised, and registering the same form twice
    ''' gives it two slots.
    ''' </summary>
    Public Sub SetFFormsRef(ByRef x As Form)
        Try
            Dim i As Integer

            For i = 0 To UBound(FForms) - 1

                If FForms(i) Is Nothing Then
                    FForms(i) = x
                    Exit For
                End If

            Next

        Catch excp As Exception
            MsgBox(excp.Message & vbNewLine & vbNewLine & excp.StackTrace, MsgBoxStyle.Critical, "ERROR:ModForms-SetFormRef")

            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Exception, clsQUAVOVEXEventLogger.LogTargets.EventLog, excp.Message & excp.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Hides each registered form and clears its slot, leaving the registry ready for fresh
    ''' SetFFormsRef calls; the forms are hidden here, not disposed.
    ''' </summary>
    Public Sub CloseAllForms()
        Try
            Dim i As Integer

            For i = 0 To UBound(FForms) - 1
                If Not FForms(i) Is Nothing Then
                    ' A failure in Hide is swallowed so that the slot is still cleared and the
                    ' loop goes on to the remaining forms.
                    Try
                        FForms(i).Hide()
                    Catch excp As Exception

                    End Try

                    FForms(i) = Nothing
                End If
            Next

            ' Runs a collection once the registry has dropped all the references it held.
            GC.Collect()
        Catch excp As Exception
            MsgBox(excp.Message & vbNewLine & vbNewLine & excp.StackTrace, MsgBoxStyle.Critical, "ERROR:ModForms-CloseAllForms")

            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Exception, clsQUAVOVEXEventLogger.LogTargets.EventLog, excp.Message & excp.StackTrace)
            End If
        Finally
        End Try
    End Sub

    Public Sub NotDoneYet()
        MsgBox("This Operation is not implemented at this time.", MsgBoxStyle.OkOnly, "Message")
    End Sub

    Public Sub LoadDefaultSettingsFile(ByVal iMode As Integer)

    End Sub

    ''' <summary>
    ''' Sets gsMainDir to a fixed folder ending in a backslash so that callers can append file names
    ''' directly.
    ''' </summary>
    Public Sub SetMainDirectory()
        Try

            Dim sTmp As String = ""
            sTmp = "C:\NBSCTL"

            ' Mid from position Len yields the last character: for "C:\NBSCTL" it is "L", so a
            ' backslash is appended, giving "C:\NBSCTL\"; a path that already ends in a backslash
            ' is left as is.
            Dim sTmp2 As String = Mid(sTmp, Len(sTmp))

            If sTmp2 = "\" Then
            Else
                sTmp = sTmp & "\"
            End If

            gsMainDir = sTmp

        Catch excp As Exception
            MsgBox(excp.Message & vbNewLine & vbNewLine & excp.StackTrace, MsgBoxStyle.Critical, "ERROR:ModForms-SetMainDir")

            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Exception, clsQUAVOVEXEventLogger.LogTargets.EventLog, excp.Message & excp.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Applies FermSettings to every active loop of the unit and then sets OperatingMode to 1;
    ''' nothing happens when the controller is inactive. Limits are only narrowed toward the table
    ''' values, while gains, NormConst and DeadBand are overwritten unconditionally.
    ''' </summary>
    Public Sub ChangeToFerm(ByVal iUnit As Integer)
        Try
            Dim dDef As Double
            Dim dCur As Double
            Dim i As Integer = 0
            Dim iLType As Integer = 255

            If objController(iUnit).Active Then
                For i = 0 To TRACES_PER_UNIT - 1
                    If goLoops(iUnit, i).Active Then
                        ' The loop type selects the table row; a type outside 0 to 10 throws, and
                        ' the catch below stops the walk part way, so earlier loops keep their new
                        ' values and OperatingMode is left unchanged.
                        iLType = goLoops(iUnit, i).LoopType

                        ' Set High Limit
                        dCur = goLoops(iUnit, i).SPHighLimit
                        dDef = FermSettings(iLType).SetHigh

                        ' The high cap is lowered only when it lies above the default, and the
                        ' setpoint is then clamped against that same default rather than against
                        ' the loop's current cap. Example: SPHighLimit 80, SetHigh 60 and SetPoint
                        ' 70 give a cap of 60 and a setpoint of 60; with SPHighLimit 50 the cap
                        ' stays 50 and a setpoint of 55 is kept.
                        If dCur > dDef Then
                            ChangeSetHighLimit(iUnit, i, dDef)
                        End If

                        dCur = goLoops(iUnit, i).SetPoint

                        If dCur > dDef Then
                            goLoops(iUnit, i).SetPoint = dDef
                        End If

                        ' Set Low Limit
                        dCur = goLoops(iUnit, i).SPLowLimit
                        dDef = FermSettings(iLType).SetLow

                        ' Mirror of the high side: a low cap below the default is raised, and a
                        ' setpoint under the default is lifted to it. Because the high side runs
                        ' first, a default low above the default high leaves the setpoint at the
                        ' low value.
                        If dCur < dDef Then
                            ChangeSetLowLimit(iUnit, i, dDef)
                        End If

                        dCur = goLoops(iUnit, i).SetPoint

                        If dCur < dDef Then
                            goLoops(iUnit, i).SetPoint = dDef
                        End If

                        ' ABS High, ABS Low, SP High, SP Low

                        ' ABS High Limit
                        dCur = goLoops(iUnit, i).ABSHighLimit
                        dDef = FermSettings(iLType).ABSHigh


                        ' Alarm limits follow the same narrowing rule; a limit already inside the
                        ' default band is left unchanged.
                        If dCur > dDef Then
                            ChangeAlarmABSHighLimit(iUnit, i, dDef)
                        End If

                        ' ABS Low Limit
                        dCur = goLoops(iUnit, i).ABSLowLimit
                        dDef = FermSettings(iLType).ABSLow

                        If dCur < dDef Then
                            ChangeAlarmABSLowLimit(iUnit, i, dDef)
                        End If

                        ' 2) Change ID PConst
                        dDef = FermSettings(iLType).PGain

                        ' Each active loop gets these values written through the Change routines,
                        ' whether or not they differ from the current ones.
                        ChangePGain(iUnit, i, dDef)

                        ' 3) Change ID TConst
                        dDef = FermSettings(iLType).IGain

                        ChangeIGain(iUnit, i, dDef)

                        ' 4) Change ID DConst
                        dDef = FermSettings(iLType).DGain

                        ChangeDGain(iUnit, i, dDef)

                        ' 5) Change ID NormConst
                        dDef = FermSettings(iLType).NormConst

                        ChangeNormConst(iUnit, i, dDef)

                        ' 6) Change ID DeadBand
                        dDef = FermSettings(iLType).DeadBand

                        ChangeDeadBand(iUnit, i, dDef)

                        ' 7) Switch Off Cascading
                        ChangeCascFrom(iUnit, i, -1)

                    End If
                Next

                ' Reached only after every active loop has been updated without an exception.
                objController(iUnit).OperatingMode = 1

            End If

        Catch excp As Exception
            MsgBox(excp.Message & vbNewLine & vbNewLine & excp.StackTrace, MsgBoxStyle.Critical, "ERROR:ModForms-ChgToFerm")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Exception, clsQUAVOVEXEventLogger.LogTargets.EventLog, excp.Message & excp.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as ChangeToFerm but reads CellSettings and finishes by setting OperatingMode
    ''' to 0; a change to the step order in one routine should be copied to the other.
    ''' </summary>
    Public Sub ChangeToCell(ByVal iUnit As Integer)
        Try
            Dim dDef As Double
            Dim dCur As Double
            Dim i As Integer = 0
            Dim iLType As Integer = 255

            If objController(iUnit).Active Then
                For i = 0 To TRACES_PER_UNIT - 1
                    If goLoops(iUnit, i).Active Then
                        iLType = goLoops(iUnit, i).LoopType

                        ' Set High Limit
                        dCur = goLoops(iUnit, i).SPHighLimit
                        dDef = CellSettings(iLType).SetHigh

                        If dCur > dDef Then
                            ChangeSetHighLimit(iUnit, i, dDef)
                        End If

                        dCur = goLoops(iUnit, i).SetPoint

                        If dCur > dDef Then
                            goLoops(iUnit, i).SetPoint = dDef
                        End If

                        ' Set Low Limit
                        dCur = goLoops(iUnit, i).SPLowLimit
                        dDef = CellSettings(iLType).SetLow

                        If dCur < dDef Then
                            ChangeSetLowLimit(iUnit, i, dDef)
                        End If

                        dCur = goLoops(iUnit, i).SetPoint

                        If dCur < dDef Then
                            goLoops(iUnit, i).SetPoint = dDef
                        End If

                        ' ABS High, ABS Low, SP High, SP Low

                        ' ABS High Limit
                        dCur = goLoops(iUnit, i).ABSHighLimit
                        dDef = CellSettings(iLType).ABSHigh


                        If dCur > dDef Then
                            ChangeAlarmABSHighLimit(iUnit, i, dDef)
                        End If

                        ' ABS Low Limit
                        dCur = goLoops(iUnit, i).ABSLowLimit
                        dDef = CellSettings(iLType).ABSLow

                        If dCur < dDef Then
                            ChangeAlarmABSLowLimit(iUnit, i, dDef)
                        End If

                        ' 2) Change ID PConst
                        dDef = CellSettings(iLType).PGain

                        ChangePGain(iUnit, i, dDef)

                        ' 3) Change ID TConst
                        dDef = CellSettings(iLType).IGain

                        ChangeIGain(iUnit, i, dDef)

                        ' 4) Change ID DConst
                        dDef = CellSettings(iLType).DGain

                        ChangeDGain(iUnit, i, dDef)

                        ' 5) Change ID NormConst
                        dDef = CellSettings(iLType).NormConst

                        ChangeNormConst(iUnit, i, dDef)

                        ' 6) Change ID DeadBand
                        dDef = CellSettings(iLType).DeadBand

                        ChangeDeadBand(iUnit, i, dDef)

                        ' 7) Switch Off Cascading
                        ChangeCascFrom(iUnit, i, -1)

                    End If
                Next

                ' Reached only when all active loops were processed; an exception earlier leaves
                ' the mode as it was.
                objController(iUnit).OperatingMode = 0

            End If

        Catch excp As Exception
            MsgBox(excp.Message & vbNewLine & vbNewLine & excp.StackTrace, MsgBoxStyle.Critical, "ERROR:ModForms-ChgToCell")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Exception, clsQUAVOVEXEventLogger.LogTargets.EventLog, excp.Message & excp.StackTrace)
            End If
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Shuts down the OPC provider when a connection object exists and then ends the process at
    ''' once with End.
    ''' </summary>
    Public Sub EndProgram()

        If Not OPCConn Is Nothing Then
            OPCConn.ShutdownProvider()
        End If

        End

    End Sub

    Private Sub Notes()

    End Sub

End Module
End Namespace
