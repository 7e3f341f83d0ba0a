Option Strict Off
Option Explicit On 


Imports System
Imports System.Threading
Imports System.Runtime.InteropServices


''' <summary>
''' One controller of the system. Controller numbers below 4 own 32 loops, a control timer and a
''' mutex; every controller owns 8 hardware modules. Each timer pass runs the active loops and then
''' sends the gas mix duty cycles to module 3.
''' </summary>
Public Class clsB310Controller
    Implements IDisposable
    ' **************************************************************************************************
    '   History:
    '       05/04/05    Add ReadConfigBlock, WriteConfigBlock methods.
    ' **************************************************************************************************
    Private Class StateObject
        ''' <summary>
        ''' Passed to the control timer as its state. TmrRef is set once the timer exists.
        ''' </summary>
        Public Value As Integer = 0
        Public TmrRef As Timer = Nothing
        Public TimerOn As Boolean = False

    End Class
    
    Private moCtrlBus As clsB310ControlBus
    
    '  Other Output definitions
    Private miGasMixPer As Integer                  ' Gas mixer cycle time PWM period

    'Gas Mix Duty Cycles
    Private miCO2Duty As Integer                            'Percentage duty cycle for CO2 gas
    Private miN2Duty As Integer                             'Percentage duty cycle for N2 gas
    Private miO2Duty As Integer                             'Percentage duty cycle for O2 gas
    Private miAirDuty As Integer                            'Percentage duty cycle for Air

    Private miGasOvlyMixPeriod As Integer           ' Gas overlay mixer cycle time PWM period

    'Gas Overlay Mix Duty Cycles
    Private miCO2OvlyDuty As Integer                        'Percentage duty cycle for CO2 gas overlay
    Private miN2OvlyDuty As Integer                         'Percentage duty cycle for N2 gas overlay    
    Private miO2OvlyDuty As Integer                         'Percentage duty cycle for O2 gas overlay
    Private miAirOvlyDuty As Integer                        'Percentage duty cycle for Air overlay    
    
    'Gas Overlay Cascade Control
    Private mfOvlCO2Max As Single

    Private mfPHOut As Single                               'Manipulated variable for pH Control Loop
    Private mfDOOut As Single                               'Manipulated variable for DO Control Loop on B310CB Systems
    Private mfO2ENOut As Single                             'Manipulated variable for DO Control Loop on B310CF Systems
    Private mfO2ENOvlyOut As Single                         'Manipulated variable for Overlay DO Control Loop on B310CF Systems
    Private mfAirOut As Single
    Private mfO2Out As Single
    Private mfN2Out As Single
    Private mfCO2Out As Single
    Private mfCO2Mult As Single                             'Manipulated variable for Multiplier Control Loop
    Private miTrendPer As Integer                           'Time period for trends
    Private miOperMode As Integer                           '0 = Manual, 1 = Auto

    
    Private msUnitName As String                            'Name of the bioreactor unit
    Private miUnitType As Integer                           'Unit System Type
    Private mbControlFlag As Boolean                        'Is set while control is in progress
    Private mbLoopActive As Boolean                         'Is set if any loop is active

    Private moStateObj As StateObject                       'Timer state object

    Private mfMixTotalFlow As Single                        'Gas Mix Total Flow Control
    Private miGasMixMode As Integer                         'Gas Mix Control Mode    
    Private miGasMixCycleTime As Integer                    'Gas Mix Cycle Time
    Private miGasMixOffTime As Integer                      'Gas Mix Time off
    Private miGasMixTimer As Integer                        'Gas Mix On Timer
    Private msControllerMode As String                      'Controller Mode
    Private mbOITLocked As Boolean = False                  'Controller OIT Locked Status    
    Private mbVesselLight As Boolean = False                'BF415 Vessel Light
    Private mbPauseControlThread As Object                  'Pause control thread

    Private mControlPassCount As Long = 0                   'Number of control passes
    Private mControlInterval As Integer = 1000              'Control Interval
    Private mModMsgCount As Long = 0                        'Number of control messages sent to the modules
    Private mAFSMsgCount As Long = 0                        'Number of control messages sent to the AFS

    'Thread Priority
    Private mScadaPriority As String
    'Status Flags
    Private mProcModMsg As Boolean
    Private mProcAFSMsg As Boolean

    'Sequence Controller Instrument Object
    Private moSeqCtrlr As Object = Nothing

    ' Control loops and hardware modules, accessed through bounds-checked properties.
    Private objLoop(31) As clsB310Loop
    Private objHdwModule(7) As clsB310HdwModule

    Private objControlTmr As Timer      ' Timer that regulates the control interval.

    Private mbContTmrFlag As Boolean    ' Flag set when control timer is running.
    Private miControlNumber As Integer     ' Bioreactor number
    Private mbActive As Boolean         ' Controller Active Flag
    Private mbAudAlarm As Boolean       ' Audible alarm
    Private miNumModules As Integer     ' Number of I/O modules supporting this bioreactor
    Private miNumLoops As Integer       ' Number of control loops supporting this bioreactor

    Private mCtrlMutex As Mutex         ' Control thread mutex

    Public Property OITLocked() As Boolean
        Get
            OITLocked = mbOITLocked
        End Get
        Set(ByVal Value As Boolean)
            mbOITLocked = Value
        End Set
    End Property

    Public ReadOnly Property NumModules() As Integer
        Get
            NumModules = miNumModules
        End Get
    End Property

    ''' <summary>
    ''' Default property, so controller(i) returns module i. Valid indexes are 0 to 7; any other
    ''' index returns Nothing instead of throwing.
    ''' </summary>
    Default Public ReadOnly Property HdwModules(ByVal index As Integer) As clsB310HdwModule
        Get
            If index < 0 Or index > UBound(objHdwModule) Then
                HdwModules = Nothing
            Else
                HdwModules = objHdwModule(index)
            End If
        End Get
    End Property

    Property AudibleAlarm() As Boolean
        Get
            AudibleAlarm = mbAudAlarm
        End Get
        Set(ByVal Value As Boolean)
            mbAudAlarm = Value
            ' Module 0 pin 9 is the alarm output reserved in New. On sends duty 500 with period
            ' 2000; off sends duty 0 and keeps the pin assigned.
            If Not objHdwModule(0) Is Nothing Then
                If mbAudAlarm Then
                    'NOTE: Output 9 = Alarm
                    objHdwModule(0).SetSPWM(9, 2000, 500)
                Else
                    objHdwModule(0).SetSPWM(9, 2000, 0)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' UType picks the module and pin: 1 drives module 4 pin 4, 2 drives module 0 pin 8. Any other
    ''' value only stores the flag. The getter ignores UType.
    ''' </summary>
    Property BF415VesselLight(Optional ByVal UType As Integer = 1) As Boolean
        Get
            BF415VesselLight = mbVesselLight
        End Get
        Set(ByVal Value As Boolean)
            mbVesselLight = Value
            If UType = 1 Then   'BF415 Single Vessel
                If Not objHdwModule(4) Is Nothing Then
                    If mbVesselLight Then
                        'NOTE: Output 4 = Light
                        objHdwModule(4).SetSPWM(4, 1000, 1000)
                    Else
                        objHdwModule(4).SetSPWM(4, 1000, 0)
                    End If
                End If
            ElseIf UType = 2 Then   'BF415 Dual Vessel
                If Not objHdwModule(0) Is Nothing Then
                    If mbVesselLight Then
                        'NOTE: Output 8 = Light
                        objHdwModule(0).SetSPWM(8, 1000, 1000)
                    Else
                        objHdwModule(0).SetSPWM(8, 1000, 0)
                    End If
                End If
            End If
        End Set
    End Property


    Public ReadOnly Property ControllerNumber() As Integer
        Get
            ControllerNumber = miControlNumber
        End Get
    End Property

    Public ReadOnly Property Active() As Boolean
        Get
            Active = mbActive
        End Get
    End Property

    Public ReadOnly Property NumLoops() As Integer
        Get
            NumLoops = miNumLoops
        End Get
    End Property

    ''' <summary>
    ''' Valid indexes are 0 to 31, anything else returns Nothing. For controller numbers 4 and above
    ''' every entry is Nothing.
    ''' </summary>
    Public ReadOnly Property Loops(ByVal Index As Integer) As clsB310Loop
        Get
            If Index < 0 Or Index > UBound(objLoop) Then
                Loops = Nothing
            Else
                Loops = objLoop(Index)
            End If
        End Get
    End Property
    Public ReadOnly Property pHOut() As Single
        Get
            pHOut = mfPHOut
        End Get
    End Property
    Public ReadOnly Property DOOut() As Single
        Get
            DOOut = mfDOOut
        End Get
    End Property
    Public ReadOnly Property O2ENOut() As Single
        Get
            O2ENOut = mfO2ENOut
        End Get
    End Property
    Public ReadOnly Property CO2Mult() As Single
        Get
            CO2Mult = mfCO2Mult
        End Get
    End Property
    Public ReadOnly Property OvlCO2Max() As Single
        Get
            OvlCO2Max = mfOvlCO2Max
        End Get
    End Property
    Public ReadOnly Property AirOut() As Single
        Get
            AirOut = mfAirOut
        End Get
    End Property
    Public ReadOnly Property O2Out() As Single
        Get
            O2Out = mfO2Out
        End Get
    End Property
    Public ReadOnly Property N2Out() As Single
        Get
            N2Out = mfN2Out
        End Get
    End Property
    Public ReadOnly Property CO2Out() As Single
        Get
            CO2Out = mfCO2Out
        End Get
    End Property

    Public Property GasMixPeriod() As Integer
        Get
            GasMixPeriod = miGasMixPer
        End Get
        Set(ByVal Value As Integer)
            miGasMixPer = Value
        End Set
    End Property

    Public Property GasOvlyMixPeriod() As Integer
        Get
            GasOvlyMixPeriod = miGasOvlyMixPeriod
        End Get
        Set(ByVal Value As Integer)
            miGasOvlyMixPeriod = Value
        End Set
    End Property

    Public Property MixTotalFlow() As Single
        Get
            MixTotalFlow = mfMixTotalFlow
        End Get
        Set(ByVal Value As Single)
            mfMixTotalFlow = Value
        End Set
    End Property

    Public Property ControllerMode() As String
        Get
            ControllerMode = msControllerMode
        End Get
        Set(ByVal Value As String)
            msControllerMode = Value
        End Set
    End Property

    Public Property GasMixMode() As Integer
        Get
            GasMixMode = miGasMixMode
        End Get
        Set(ByVal Value As Integer)
            miGasMixMode = Value
        End Set
    End Property


    Public Property GasMixCycleTime() As Integer
        Get
            GasMixCycleTime = miGasMixCycleTime
        End Get
        Set(ByVal Value As Integer)
            'Changing the gas mix cycle time will reset the gas mix cycle time counter
            miGasMixCycleTime = Value
            ' The cycle counter restarts at the off time, not at zero.
            miGasMixTimer = miGasMixOffTime
        End Set
    End Property

    Public Property GasMixOffTime() As Integer
        Get
            GasMixOffTime = miGasMixOffTime
        End Get
        Set(ByVal Value As Integer)
            'Changing the gas mix off time will reset the gas mix cycle time counter
            miGasMixOffTime = Value
            ' Same restart as GasMixCycleTime, so changing either setting begins a new cycle.
            miGasMixTimer = miGasMixOffTime
        End Set
    End Property

    Public Property TrendTimePeriod() As Integer
        Get
            TrendTimePeriod = miTrendPer
        End Get
        Set(ByVal Value As Integer)
            miTrendPer = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept in an Object field, with Option Strict Off doing the conversion. While true, timer
    ''' ticks still count passes but skip all control work.
    ''' </summary>
    Public Property PauseControlThread() As Boolean
        Get
            PauseControlThread = mbPauseControlThread
        End Get
        Set(ByVal value As Boolean)
            mbPauseControlThread = value
        End Set
    End Property

    Public Property OperatingMode() As Integer
        Get
            OperatingMode = miOperMode
        End Get
        Set(ByVal Value As Integer)
            miOperMode = Value
        End Set
    End Property

    Public Property UnitType() As Integer
        Get
            UnitType = miUnitType
        End Get
        Set(ByVal Value As Integer)
            miUnitType = Value
        End Set
    End Property

    Public Property UnitName() As String
        Get
            UnitName = msUnitName
        End Get
        Set(ByVal Value As String)
            msUnitName = Value
        End Set
    End Property

    Public ReadOnly Property CycleMixTimer() As Integer
        Get
            CycleMixTimer = miGasMixTimer
        End Get
    End Property

    Public Property SeqCtrlr() As Object
        Get
            SeqCtrlr = moSeqCtrlr
        End Get
        Set(ByVal Value As Object)
            moSeqCtrlr = Value
        End Set
    End Property

    Public ReadOnly Property ControlBus() As clsB310ControlBus
        Get
            ControlBus = moCtrlBus
        End Get
    End Property

    ' **************************************************************************************************
    '   Func:   New ()
    ' **************************************************************************************************
    Friend Sub New(ByVal ControlNum As Integer, ByVal CtrlBus As clsB310ControlBus)

        Dim i As Integer

        Try

            moCtrlBus = CtrlBus


            ' Only controller numbers below 4 get a state object, loops, mutex and timer. Higher
            ' numbers get hardware modules only, and NumLoops stays 0.
            If ControlNum < 4 Then
                moStateObj = New StateObject()
            End If

            mbPauseControlThread = False
            mControlInterval = 1000

            miControlNumber = ControlNum
            mbActive = False
            mbAudAlarm = False
            miNumLoops = 0
            ' All 8 modules are created whatever the controller number.
            miNumModules = 8
            miGasMixPer = 2000
            miCO2Duty = 0
            miN2Duty = 0
            miO2Duty = 0
            miAirDuty = 0
            msUnitName = "Name"
            miUnitType = 0
            miOperMode = 0          ' Manual by default
            miTrendPer = 60         ' Default to one minute

            'Initialize the hardware objects for this controller
            For i = 0 To 7
                objHdwModule(i) = New clsB310HdwModule(i)
                If objHdwModule(i) Is Nothing Then
                    MsgBox("Error creating hardware module object.")
                End If
            Next 'i

            If miControlNumber < 4 Then


                'Initialize the loop objects for this controller
                For i = 0 To 31
                    If objLoop(i) Is Nothing Then
                        objLoop(i) = New clsB310Loop(i, Me)
                        If objLoop(i) Is Nothing Then
                            MsgBox("Error creating loop object.")
                        End If
                    End If

                Next 'i
                miNumLoops = 32
                mCtrlMutex = New Mutex

                ' Due time and period are both Infinite, so no pass runs until SetActive(True)
                ' starts the timer.
                objControlTmr = New Timer(AddressOf ControlTimer, moStateObj, Threading.Timeout.Infinite, Threading.Timeout.Infinite)
                ' moStateObj exists here because this branch uses the same below-4 test that
                ' created it.
                moStateObj.TmrRef = objControlTmr

                ' Assign the local alarm hardware.
                ' AudibleAlarm drives pin 9 on module 0, so the pin must be assigned as SPWM
                ' first. Any other returned type is reported.
                If objHdwModule(0).AssignOutputDevice(9, 32, "AlarmOut") <> clsB310Loop.OutType.OT_SPWM Then
                    MsgBox("Unable to assign alarm output device.")
                End If


            End If

            mbControlFlag = False


        Catch ex As Exception
            MsgBox("Error: clsB310Controller.New. " & ex.ToString())
            If Not Logger Is Nothing Then
                Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString() & " " & ex.StackTrace)
            End If
        End Try

    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Dim i As Integer

        Try
            ' The timer stops first so no new pass can start. SetActive(False) then waits for a
            ' running pass and zeroes every loop's CV, which needs the loops still present. That
            ' is why loops and modules are disposed only afterwards.
            If Not (objControlTmr Is Nothing) Then
                objControlTmr.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
                objControlTmr.Dispose()
                objControlTmr = Nothing
            End If

            SetActive(False)
            For i = 0 To 31
                If Not (objLoop(i) Is Nothing) Then
                    objLoop(i).Dispose()
                    objLoop(i) = Nothing
                End If
            Next 'i

            For i = 0 To 7
                If Not (objHdwModule(i) Is Nothing) Then
                    objHdwModule(i).Dispose()
                    objHdwModule(i) = Nothing
                End If
            Next 'i

            If Not mCtrlMutex Is Nothing Then mCtrlMutex.Close()
            mCtrlMutex = Nothing
        Catch ex As Exception
            MsgBox("Error: clsB310Controller.Dispose. " & ex.ToString())
            If Not Logger Is Nothing Then
                Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString() & " " & ex.StackTrace)
            End If
        End Try
    End Sub

    '!---------------------------------------------------------------------------
    '! Func:   WriteConfigBlock ()
    Public Function WriteConfigBlock(ByVal BlockNum As Integer, ByVal Data() As Byte) As Boolean
        ' Valid block numbers are 0 to 62. Out of range, or with no control bus, the function
        ' returns the default False and sends nothing.
        If BlockNum < 0 Or BlockNum > 62 Then

        Else
            ' CALL WRITE CONFIG METHOD.

            If Not moCtrlBus Is Nothing Then
                Return moCtrlBus.WriteConfig(miControlNumber, BlockNum, Data)
            End If
        End If
    End Function


    '!---------------------------------------------------------------------------
    '! Func:   ReadConfigBlock ()
    Public Function ReadConfigBlock(ByVal BlockNum As Integer) As Byte()

        ' Out of range, or with no control bus, the result is Nothing, so callers must check it.
        If BlockNum < 0 Or BlockNum > 62 Then
            ReadConfigBlock = Nothing
        Else
            'CALL READ CONFIG METHOD
            If Not moCtrlBus Is Nothing Then
                Return moCtrlBus.ReadConfig(miControlNumber, BlockNum)
            End If
        End If

    End Function

    '!---------------------------------------------------------------------------

    Friend Sub SetActive(ByVal Active As Boolean)
        Try
            ' Setting the same state again does nothing. Deactivating a controller that is already
            ' inactive does not zero the CVs again.
            If mbActive = Active Then
                Exit Sub
            End If

            mbActive = Active
            If mbActive = True Then
                'Set up timers here.
                If Not (objControlTmr Is Nothing) Then
                    ' The interval is used as both due time and period, so the first pass comes
                    ' one interval after activation, e.g. 1000 ms.
                    objControlTmr.Change(mControlInterval, mControlInterval)
                End If
            Else

                ' The timer stops before the mutex wait. Once the wait returns, no pass is running
                ' and none can start, and only then are all 32 CVs forced to 0.
                If Not objControlTmr Is Nothing Then
                    objControlTmr.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
                End If

                'Kill timer and await the completion of any control-in-process.
                mCtrlMutex.WaitOne()
                mCtrlMutex.ReleaseMutex()
                'Loop through all Controls and set CV to 0.
                Dim i As Integer
                For i = 0 To 31
                    objLoop(i).OverideCV(0)
                Next 'i
            End If

        Catch ex As Exception
            MsgBox("Error: clsB310Controller.SetActive. " & ex.ToString())
            If Not Logger Is Nothing Then
                Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString() & " " & ex.StackTrace)
            End If
        End Try
    End Sub

    '!---------------------------------------------------------------------------

    Private Sub ControlTimer(ByVal State As Object)
        ' The pass count goes up on every tick, including paused ticks and overrun ticks.
        Dim i As Integer
        Dim buff() As Byte

        ' Increment the control pass count.
        mControlPassCount += 1

        'If not paused then
        If Not mbPauseControlThread Then

            Try
                'Initialize control interval data buffer
                ReDim buff(15)

                ' The flag is set before the mutex is taken. A tick that arrives while the
                ' previous pass is still running beeps and returns without waiting, so late passes
                ' are dropped, not queued.
                If mbControlFlag Then
                    Beep()
                    Exit Sub                    ' Prevents errors caused by timer event overruns.
                Else

                    mbControlFlag = True
                End If

                ' Increment Timer
                If msControllerMode <> "Fermentation" Then
                    ' The counter moves in whole seconds of interval \ 1000. An interval of 1000
                    ' ms adds 1 and 2500 ms adds 2; anything under 1000 adds 0. With a cycle time
                    ' of 60, reaching 60 wraps the counter to 0. In Fermentation mode the counter
                    ' is held at the off time.
                    miGasMixTimer = miGasMixTimer + (mControlInterval \ 1000)
                    If miGasMixTimer >= miGasMixCycleTime Then
                        miGasMixTimer = 0
                    End If
                Else
                    miGasMixTimer = miGasMixOffTime
                End If

                ' The mutex is held from here through the sequence controller tick. SetActive and
                ' ControlTimerInterval wait on it, so neither can act mid-pass. A tick that got
                ' the mutex only after SetActive(False) zeroed the CVs runs no pass.
                mCtrlMutex.WaitOne()
                If Not mbActive Then
                    mCtrlMutex.ReleaseMutex()
                    mbControlFlag = False
                    Exit Sub
                End If

                Try
                    'Perform control function on every control loop.

                    miAirDuty = 0
                    ' Mixer duties are cleared before the loops run, and active loops set them
                    ' again. A gas that no loop set in this pass goes out as 0. Overlay duties are
                    ' not cleared and keep their last value.
                    miO2Duty = 0
                    miN2Duty = 0
                    miCO2Duty = 0
                    mbLoopActive = False              'Initialize loop active flag for Gas Mix SPWM Initialization


                    ' One Try covers all 32 loops, so an exception in one loop skips the remaining
                    ' loops for this pass. The gas outputs below are still sent with whatever
                    ' duties were set so far.
                    For i = 0 To 31
                        If objLoop(i).Active Then
                            mbLoopActive = True        'Set the loop active flag so Gas Mix SPWM Initialization occurs
                            If Not Logger Is Nothing Then
                                Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.INFO, clsQUAVOVEXEventLogger.LogTargets.FILE, "Running control function for loop " & i & ".")
                            End If

                            objLoop(i).RunControl()
                            ' Gives up the rest of the time slice between loops.
                            Thread.Sleep(0)
                            If Not Logger Is Nothing Then
                                Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.INFO, clsQUAVOVEXEventLogger.LogTargets.FILE, "Running control complete for lop " & i & ".")
                            End If
                        End If
                    Next 'i

                Catch e As Exception
                    MsgBox("Error in RunControl for Loop " & i & " . " & e.ToString())
                    If Not Logger Is Nothing Then
                        Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, e.ToString() & " " & e.StackTrace)
                    End If

                End Try

                Try
                    'Output gas mix requirements
                    If Not Logger Is Nothing Then
                        Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.INFO, clsQUAVOVEXEventLogger.LogTargets.FILE, "Updating GasMix Outputs")
                    End If

                    ' When no loop is active, nothing is sent to module 3 and its outputs keep the
                    ' last values sent. And evaluates both sides, which does no harm here.
                    If Not objHdwModule(3) Is Nothing And mbLoopActive Then
                        objHdwModule(3).SetSPWM(0, miGasMixPer, miCO2Duty)
                        objHdwModule(3).SetSPWM(1, miGasMixPer, miN2Duty)
                        objHdwModule(3).SetSPWM(2, miGasMixPer, miO2Duty)
                        objHdwModule(3).SetSPWM(3, miGasMixPer, miAirDuty)

                        'If the module firmware rev is >1.5 then the module supports two SPWM outputs.
                        'Send the current gas mixer duty cycles to the SPWM output pins 4-7 (slave pins)
                        If objHdwModule(3).FWRev > 1.5 Then
                            ' Overlay pins run in reverse, mirroring pins 0 to 3: CO2 on 7, N2 on
                            ' 6, O2 on 5, Air on 4. Only module firmware above 1.5 gets them.
                            objHdwModule(3).SetSPWM(7, miGasOvlyMixPeriod, miCO2OvlyDuty)
                            objHdwModule(3).SetSPWM(6, miGasOvlyMixPeriod, miN2OvlyDuty)
                            objHdwModule(3).SetSPWM(5, miGasOvlyMixPeriod, miO2OvlyDuty)
                            objHdwModule(3).SetSPWM(4, miGasOvlyMixPeriod, miAirOvlyDuty)
                        End If
                    End If

                    If Not Logger Is Nothing Then
                        Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.INFO, clsQUAVOVEXEventLogger.LogTargets.FILE, "Updating GasMix Outputs Complete")
                    End If

                Catch e As Exception
                    MsgBox("Error: setting Gas mix values. " & e.ToString())
                    If Not Logger Is Nothing Then
                        Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, e.ToString() & " " & e.StackTrace)
                    End If
                End Try

                'Note: enabled in GBU v3.0.1
                'GBU Version >3.0.0 updates the Sequence Controller only for stand-alone B310 systems
                If Not moSeqCtrlr Is Nothing Then
                    ' SeqCtrlr is typed Object, so TickNSecond is bound at run time. It gets the
                    ' same whole-second step as the gas mix counter.
                    moSeqCtrlr.TickNSecond(mControlInterval \ 1000)
                End If

                mCtrlMutex.ReleaseMutex()

                mbControlFlag = False

            Catch ex As Exception
                If Not Logger Is Nothing Then
                    Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString() & " " & ex.StackTrace)
                End If
                ' The failure may come before the mutex was taken, and then ReleaseMutex throws;
                ' that exception is ignored here. Clearing the flag keeps the next tick from being
                ' treated as an overrun.
                Try
                    mCtrlMutex.ReleaseMutex()
                Catch ex2 As Exception
                End Try
                mbControlFlag = False
            End Try
        End If
    End Sub
    '--------------------------------------------------------------------------
    '  Setters for Control Loops

    Friend Sub SetCO2Duty(ByVal Duty As Integer)
        ' Setters the loops call. Duties written between the reset and the gas mix output of a
        ' pass are the values sent to module 3.
        miCO2Duty = Duty
    End Sub

    Friend Sub SetCO2OvlyDuty(ByVal Duty As Integer)
        miCO2OvlyDuty = Duty
    End Sub

    Friend Sub SetN2OvlyDuty(ByVal Duty As Integer)
        miN2OvlyDuty = Duty
    End Sub

    Friend Sub SetN2Duty(ByVal Duty As Integer)
        miN2Duty = Duty
    End Sub

    Friend Sub SetO2Duty(ByVal Duty As Integer)
        miO2Duty = Duty
    End Sub

    Friend Sub SetO2OvlyDuty(ByVal Duty As Integer)
        miO2OvlyDuty = Duty
    End Sub

    Friend Sub SetAirDuty(ByVal Duty As Integer)
        miAirDuty = Duty
    End Sub

    Friend Sub SetAirOvlyDuty(ByVal Duty As Integer)
        miAirOvlyDuty = Duty
    End Sub

    Friend Sub SetpHOut(ByVal Value As Single)
        mfPHOut = Value
    End Sub

    Friend Sub SetO2ENOut(ByVal Value As Single)
        mfO2ENOut = Value
    End Sub

    Friend Sub SetO2ENOvlyOut(ByVal Value As Single)
        mfO2ENOvlyOut = Value
    End Sub

    Friend Sub SetDOOut(ByVal Value As Single)
        mfDOOut = Value
    End Sub

    Friend Sub SetCO2Mult(ByVal Value As Single)
        mfCO2Mult = Value
    End Sub

    Friend Sub SetOvlCO2Max(ByVal Value As Single)
        mfOvlCO2Max = Value
    End Sub

    Friend Sub SetOvlTMFC(ByVal State As Boolean)
        Dim i As Integer

        For i = 0 To 31
            ' Only the first loop named "OvlFlo" is switched. If no loop has that name, nothing
            ' changes.
            If (objLoop(i).LpName = "OvlFlo") Then

                If (State = True) Then
                    objLoop(i).ControlMode = clsB310Loop.ContMode.CM_ON
                Else
                    objLoop(i).ControlMode = clsB310Loop.ContMode.CM_OFF
                End If

                Exit For
            End If
        Next 'i

    End Sub

    Friend Sub SetAirOut(ByVal Value As Single)
        mfAirOut = Value
    End Sub

    Friend Sub SetO2Out(ByVal Value As Single)
        mfO2Out = Value
    End Sub

    Friend Sub SetN2Out(ByVal Value As Single)
        mfN2Out = Value
    End Sub

    Friend Sub SetCO2Out(ByVal Value As Single)
        mfCO2Out = Value
    End Sub

    Public Property ControlTimerInterval() As Integer
        Get
            ControlTimerInterval = mControlInterval
        End Get

        Set(ByVal Value As Integer)
            ' Holding the mutex makes the change land between passes. On an active controller the
            ' new value becomes the timer's due time and period at once; an inactive one keeps its
            ' timer stopped until SetActive(True). The next pass uses it for the gas mix counter
            ' and the sequencer tick.
            mCtrlMutex.WaitOne()
            mControlInterval = Value
            If Not objControlTmr Is Nothing And mbActive Then
                objControlTmr.Change(Value, Value)
            End If
            mCtrlMutex.ReleaseMutex()
        End Set
    End Property

    Public ReadOnly Property ControlPassCount() As Long
        Get
            ControlPassCount = mControlPassCount
        End Get
    End Property

    Public ReadOnly Property ModMsgCount() As Long
        Get
            ModMsgCount = mModMsgCount
        End Get
    End Property

    Public ReadOnly Property AFSMsgCount() As Long
        Get
            AFSMsgCount = mAFSMsgCount
        End Get
    End Property

    Public ReadOnly Property ControlThreadStat() As Boolean
        Get
            ControlThreadStat = mbControlFlag
        End Get
    End Property

    Public ReadOnly Property ProcModStat() As Boolean
        Get
            ProcModStat = mProcModMsg
        End Get
    End Property

    Public ReadOnly Property ProcAFSStat() As Boolean
        Get
            ProcAFSStat = mProcAFSMsg
        End Get
    End Property
End Class
