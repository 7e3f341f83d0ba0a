Option Strict Off
Option Explicit On

''' <summary>
''' The loop's device assignment and its control pass: input scaling, the control law and the
''' outputs sent to the hardware modules.
''' </summary>
Partial Public Class clsB310Loop

#Region "Device assignment"

    ''' <summary>
    ''' Type IT_NONE releases the input. Serial types store module and device without a hardware
    ''' module. Otherwise the module must grant the device; the old one is then freed.
    ''' </summary>
    Public Function AssignInputDev(ByVal ModNum As Integer, ByVal DevNum As Integer, ByVal IType As InType) As Boolean
        Dim bSerial As Boolean = (IType = InType.IT_SERIAL Or IType = InType.IT_SSPH Or IType = InType.IT_SSDO Or IType = InType.IT_GSESCALE)
        Try
            Me.mMutex.WaitOne()
            AssignInputDev = AssignDevice(True, Me.miInpModule, Me.miInpDev, ModNum, DevNum, IType = InType.IT_NONE, bSerial, IType)
            If AssignInputDev Then Me.meInType = IType
            Me.mMutex.ReleaseMutex()
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.AssignInputDev. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
            Me.mMutex.ReleaseMutex()
        End Try
    End Function

    Public Function AssignOutputDevA(ByVal ModNum As Integer, ByVal DevNum As Integer, ByVal OType As OutType) As Boolean
        Return AssignOutput("AssignOutputDevA", Me.miOutAModule, Me.miOutADev, Me.meOutTypeA, ModNum, DevNum, OType)
    End Function

    Public Function AssignOutputDevB(ByVal ModNum As Integer, ByVal DevNum As Integer, ByVal OType As OutType) As Boolean
        Return AssignOutput("AssignOutputDevB", Me.miOutBModule, Me.miOutBDev, Me.meOutTypeB, ModNum, DevNum, OType)
    End Function

    Public Function AssignAuxOutDev(ByVal ModNum As Integer, ByVal DevNum As Integer, ByVal OType As OutType) As Boolean
        Return AssignOutput("AssignAuxOutDev", Me.miAuxModule, Me.miAuxOutDev, Me.meAuxOutType, ModNum, DevNum, OType)
    End Function

    ''' <summary>
    ''' The output Assign functions; iModule, iDev and eType are the loop's fields for that output.
    ''' OT_NONE releases it and OT_SERIAL stores the fields without a module.
    ''' </summary>
    Private Function AssignOutput(ByVal sCaller As String, ByRef iModule As Integer, ByRef iDev As Integer, ByRef eType As OutType, ByVal ModNum As Integer, ByVal DevNum As Integer, ByVal OType As OutType) As Boolean
        Try
            Me.mMutex.WaitOne()
            AssignOutput = AssignDevice(False, iModule, iDev, ModNum, DevNum, OType = OutType.OT_NONE, OType = OutType.OT_SERIAL, InType.IT_NONE)
            If AssignOutput Then eType = OType
            Me.mMutex.ReleaseMutex()
        Catch ex As Exception
            MsgBox("Error: clsB310Loop." & sCaller & ". " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
            Me.mMutex.ReleaseMutex()
        End Try
    End Function

    ''' <summary>
    ''' Shared by the Assign functions; iModule and iDev are the loop's fields for that device.
    ''' A module the controller does not have (such as 255, "none") fails.
    ''' </summary>
    Private Function AssignDevice(ByVal IsInput As Boolean, ByRef iModule As Integer, ByRef iDev As Integer, ByVal ModNum As Integer, ByVal DevNum As Integer, ByVal bRelease As Boolean, ByVal bSerial As Boolean, ByVal IType As InType) As Boolean
        Dim oModule As clsB310HdwModule
        If Not bRelease And Not bSerial Then
            oModule = moController.HdwModules(ModNum)
            If oModule Is Nothing Then Return False
            If IsInput Then
                If Not oModule.AssignInputDevice(DevNum, Me.miLpNumber, IType) Then Return False
            ElseIf oModule.AssignOutputDevice(DevNum, Me.miLpNumber, Me.msName) = OutType.OT_NONE Then
                Return False
            End If
        End If
        If bRelease Or bSerial Or iModule <> ModNum Or iDev <> DevNum Then
            oModule = moController.HdwModules(iModule)
            If Not oModule Is Nothing Then oModule.ReleaseDevice(IsInput, iDev, Me.miLpNumber)
        End If
        If bRelease Then
            iModule = -1
            iDev = -1
        Else
            iModule = ModNum
            iDev = DevNum
        End If
        Return True
    End Function

#End Region

#Region "Control pass"

    ''' <summary>
    ''' Reads the raw count from the input module and scales it:
    ''' value = zero + (raw - offset) * gain, with analog loops also times OnModeScale (SetSpan is
    ''' the inverse). The filter takes the value at once when the band is 0 or the step is beyond
    ''' the band, else moves FilterGain of the way to it.
    ''' </summary>
    Private Sub ScaleInput()
        Dim oModule As clsB310HdwModule
        Dim fValue As Single
        Try
            oModule = moController.HdwModules(Me.miInpModule)
            If oModule Is Nothing Then
                ' A loop without an input module, such as a pump, reads 0.
                Me.mfCurrVal = 0
                Me.mfFilterValue = 0
                Exit Sub
            End If
            Me.miRawInput = oModule.RawInput(Me.miInpDev)
            If Me.meLpType = LpType.LT_ANALOG Then
                fValue = Me.mfCalZero + (Me.miRawInput - Me.miInputOffset) * Me.mfCalGain * Me.mfOnMdScale
            Else
                fValue = Me.mfCalZero + (Me.miRawInput - Me.miInputOffset) * Me.mfCalGain
            End If
            Me.mfCurrVal = fValue
            If Me.mfFilterBand <= 0 Or Math.Abs(fValue - Me.mfFilterValue) > Me.mfFilterBand Then
                Me.mfFilterValue = fValue
            Else
                Me.mfFilterValue = Me.mfFilterValue + Me.mfFilterGain * (fValue - Me.mfFilterValue)
            End If
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.ScaleInput. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Sets mfOutPcnt by control mode. Auto (and any other mode) is PID on the normalized error;
    ''' the integral is kept in output percent. Two-channel and center-off actions run -100..100.
    ''' </summary>
    Private Sub Control()
        Dim fOutMin As Single = 0
        Dim fOutMax As Single = 100
        Dim fOut As Single
        Try
            If Me.meOutAction = Action.AC_CENTER_OFF Or Me.meOutAction = Action.AC_2CH_DIRECT Or
               Me.meOutAction = Action.AC_2CH_COMP Or Me.meOutAction = Action.AC_2CH_OVERLP Then
                fOutMin = -100
            End If
            Select Case Me.meContMode
                Case ContMode.CM_OFF
                    Me.mfOutPcnt = 0
                Case ContMode.CM_MANUAL
                    Me.mfOutPcnt = Math.Max(0, Math.Min(100, Me.mfSetPt))
                Case ContMode.CM_ON
                    Me.mfOutPcnt = Math.Max(0, Math.Min(100, Me.mfSetPt / Me.mfOnMdScale * 100))
                Case ContMode.CM_MIX
                    Call Me.TMFCMix()
                Case Else
                    Me.mfSPErr = Me.mfSetPt - Me.mfFilterValue
                    If Math.Abs(Me.mfSPErr) <= Me.mfDeadBand Then Me.mfSPErr = 0
                    Me.mfNormErr = Me.mfSPErr * 100 / Me.mfNormConst
                    Me.mfIntegral = Me.mfIntegral + Me.mfIGain * Me.mfNormErr * moController.ControlTimerInterval / 1000
                    Me.mfIntegral = Math.Max(fOutMin, Math.Min(fOutMax, Me.mfIntegral))
                    Call Me.ComputeDerivative()
                    fOut = Me.mfPGain * Me.mfNormErr + Me.mfIntegral + Me.mfDerivative
                    Me.mfOutPcnt = Math.Max(fOutMin, Math.Min(fOutMax, fOut))
            End Select
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.Control. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' pH and DO loops publish their output to the controller for the gas mix. Gas loops set the
    ''' controller's mixer duty of the gas on their output device (0 CO2, 1 N2, 2 O2, 3 Air), gas
    ''' overlay loops the overlay duty (7 CO2, 6 N2, 5 O2, 4 Air). Every other loop drives its
    ''' A, B and aux outputs on their modules.
    ''' </summary>
    Private Sub SendOutputs()
        Dim iDuty As Integer
        Dim fAux As Single
        Try
            Select Case Me.meLpType
                Case LpType.LT_GAS
                    iDuty = CInt(Me.mfTransOutA * 0.01 * moController.GasMixPeriod)
                    Select Case Me.miOutADev
                        Case 0 : moController.SetCO2Duty(iDuty)
                        Case 1 : moController.SetN2Duty(iDuty)
                        Case 2 : moController.SetO2Duty(iDuty)
                        Case 3 : moController.SetAirDuty(iDuty)
                    End Select
                Case LpType.LT_GASOVLY
                    iDuty = CInt(Me.mfTransOutA * 0.01 * moController.GasOvlyMixPeriod)
                    Select Case Me.miOutADev
                        Case 7 : moController.SetCO2OvlyDuty(iDuty)
                        Case 6 : moController.SetN2OvlyDuty(iDuty)
                        Case 5 : moController.SetO2OvlyDuty(iDuty)
                        Case 4 : moController.SetAirOvlyDuty(iDuty)
                    End Select
                Case LpType.LT_PH
                    moController.SetpHOut(Me.mfOutPcnt)
                Case LpType.LT_DO
                    moController.SetDOOut(Me.mfOutPcnt)
                Case Else
                    If Me.meAuxAction = Action.AC_REVERSE Then
                        fAux = 100 - Me.mfOutPcnt
                    Else
                        fAux = Me.mfOutPcnt
                    End If
                    SendOutput(Me.miOutAModule, Me.miOutADev, Me.meOutTypeA, Me.mfTransOutA)
                    SendOutput(Me.miOutBModule, Me.miOutBDev, Me.meOutTypeB, Me.mfTransOutB)
                    SendOutput(Me.miAuxModule, Me.miAuxOutDev, Me.meAuxOutType, fAux)
            End Select
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.SendOutputs. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
        End Try
    End Sub

    Private Sub SendOutput(ByVal ModNum As Integer, ByVal DevNum As Integer, ByVal OType As OutType, ByVal Percent As Single)
        Dim oModule As clsB310HdwModule = moController.HdwModules(ModNum)
        If oModule Is Nothing Then Exit Sub
        Select Case OType
            Case OutType.OT_SPWM, OutType.OT_FPWM, OutType.OT_ACPHASE
                oModule.SetSPWM(DevNum, Me.miPWMPeriod, CInt(Math.Max(0, Math.Min(100, Percent)) * 0.01 * Me.miPWMPeriod))
            Case OutType.OT_ANALOG_V, OutType.OT_ANALOG_I
                oModule.SetAnalogOut(DevNum, OType, Percent, Me.mbmAmp020)
        End Select
    End Sub

    ''' <summary>
    ''' The number of the controller's analog loops on TMFC inputs: module 5, devices 4 to 7.
    ''' </summary>
    Private Function GetNumTMFCs() As Integer
        Dim i As Integer
        Dim oLoop As clsB310Loop
        For i = 0 To 31
            oLoop = moController.Loops(i)
            If Not oLoop Is Nothing AndAlso oLoop.LoopType = LpType.LT_ANALOG And oLoop.InputModule = 5 And oLoop.InputDevice >= 4 And oLoop.InputDevice <= 7 Then
                GetNumTMFCs = GetNumTMFCs + 1
            End If
        Next
    End Function

#End Region

End Class
