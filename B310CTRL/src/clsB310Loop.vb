' Holds the settings and runtime state of one numbered control loop owned by a clsB310Controller.
' Each pass through RunControl computes a setpoint, scales the input, runs control, maps the
' output percent onto output channels and sends them. One mutex per instance guards the values
' that pass reads and writes: most tuning setters and the live getters take it, while display and
' alarm settings are stored without it. Gas-mixing loops work through the controller. OutputMult
' and PWMPeriod push values into it, and TMFCMix reads pH and DO outputs and other loops' modes
' from it to split a total flow among gases.
Partial Public Class clsB310Loop
    Implements IDisposable

    ''' <summary>
    ''' Kind of input hardware bound to the loop. IT_NONE is what ReleaseInputDevice sets directly
    ''' for serial-style loops and passes to AssignInputDev for the others.
    ''' </summary>
    Public Enum InType
        IT_NONE = 0
        IT_RTD = 1
        IT_TACH = 2
        IT_COND = 3
        IT_PH = 4
        IT_DO = 5
        IT_DIGITAL = 6
        IT_ANALOG = 7
        IT_SERIAL = 8
        IT_SSPH = 9
        IT_SSDO = 10
        IT_GSESCALE = 11
    End Enum

    ''' <summary>
    ''' Kind of output channel. OT_NONE marks a released output; ReleaseOutputDevA,
    ''' ReleaseOutputDevB and ReleaseAuxOutDev pass it when freeing a channel.
    ''' </summary>
    Public Enum OutType
        OT_NONE = 0
        OT_FPWM = 1
        OT_SPWM = 2
        OT_ANALOG_V = 3
        OT_ANALOG_I = 4
        OT_ACPHASE = 5
        OT_SERIAL = 6
    End Enum
    ''' <summary>
    ''' Selects how TranslateOutputs turns the output percent into channel A and B values. The 2CH
    ''' actions drive both channels, and AC_DIRECT_W_EN uses channel B as an on/off enable.
    ''' </summary>
    Public Enum Action
        AC_DIRECT = 0
        AC_DIRECT_W_EN = 1
        AC_REVERSE = 2
        AC_CENTER_OFF = 3
        AC_2CH_DIRECT = 4
        AC_2CH_COMP = 5
        AC_2CH_OVERLP = 6
    End Enum
    ''' <summary>
    ''' Loop role. LT_NONE is -1, so a new loop matches no role. AgitBoostStart, AgitBoostInc,
    ''' Sensitivity, OutputMult and PWMPeriod all branch on this value at the time they are set, so
    ''' the type should be set before them.
    ''' </summary>
    Public Enum LpType
        LT_NONE = -1
        LT_TEMP = 0
        LT_AGIT = 1
        LT_FS_PUMP = 2
        LT_PH = 3
        LT_DO = 4
        LT_GAS = 5
        LT_ANALOG = 6
        LT_SERIAL = 7
        LT_LEVEL = 8
        LT_FOAM = 9
        LT_VSPUMP = 10
        LT_AUXANALOG = 11
        LT_AUXOUT = 12
        LT_GASOVLY = 13
        LT_REDOX = 14
        LT_SSPH = 15
        LT_SSDO = 16
        LT_GSESCALE = 17
        LT_PRESSURE = 18
    End Enum
    ''' <summary>
    ''' Members without explicit values count up from the previous one, so each alias shares a
    ''' number with its partner: CM_FOAM and CM_LVL1_WET are 3, CM_WET_ON and CM_LVL2_WET are 4,
    ''' CM_WET_OFF and CM_LVL3_DRY are 5, and CM_O2_ENRH continues at 6. A comparison or Select Case
    ''' cannot tell paired names apart.
    ''' </summary>
    Public Enum ContMode
        CM_OFF
        CM_AUTO
        CM_MANUAL
        CM_FOAM
        CM_LVL1_WET = CM_FOAM
        CM_WET_ON
        CM_LVL2_WET = CM_WET_ON
        CM_WET_OFF
        CM_LVL3_DRY = CM_WET_OFF
        CM_O2_ENRH
        CM_4GAS
        CM_SPARGE
        CM_NOA
        CM_COA
        CM_ON
        CM_LVL2_DRY
        CM_LVL3_WET
        CM_NH3OA
        CM_MIX
        CM_O2N2
        CM_NOASPG
        CM_COASPG
    End Enum

#Region "Private variables"

    ''' <summary>
    ''' When False, RunControl returns at once without taking the mutex, so the loop does nothing.
    ''' </summary>
    Private mbActive As Boolean
    Private mbPrimary As Boolean
    ''' <summary>
    ''' SetZero and SetSpan change calibration only while this is True; otherwise they return
    ''' without effect.
    ''' </summary>
    Private mbEnableCal As Boolean
    Private msName As String
    Private msUnits As String
    Private meContMode As ContMode
    ''' <summary>
    ''' Set once in the constructor and only read back through LpNumber.
    ''' </summary>
    Private miLpNumber As Integer
    Private meLpType As LpType
    ''' <summary>
    ''' Current process value. OverideCV writes it and the SSPH branch of SetZero reads it, while
    ''' CurrValue reports mfFilterValue instead.
    ''' </summary>
    Private mfCurrVal As Single
    Private mfSetPt As Single
    ''' <summary>
    ''' Output percent. TranslateOutputs scales it in place by mfOutputMult for most loop types and
    ''' maps it onto mfTransOutA/B. Negative values are meaningful to the centre-off and two-channel
    ''' actions.
    ''' </summary>
    Private mfOutPcnt As Single
    ''' <summary>
    ''' Integral term; LimitIntegral can only raise it.
    ''' </summary>
    Private mfIntegral As Single
    Private mfSPErr As Single
    ''' <summary>
    ''' Normalized error sample that ComputeDerivative feeds into its ten-point window.
    ''' </summary>
    Private mfNormErr As Single
    ''' <summary>
    ''' Derivative action, recomputed only on every third ComputeDerivative call.
    ''' </summary>
    Private mfDerivative As Single
    Private mbPBandFlag As Boolean
    ''' <summary>
    ''' Setpoint limits applied by both the SetPoint setter and CalcSetpoint, except to a setpoint
    ''' of exactly zero.
    ''' </summary>
    Private mfSPHiLim As Single
    Private mfSPLoLim As Single
    Private mfPGain As Single
    Private mfIGain As Single
    Private mfDGain As Single
    Private mfDeadBand As Single
    ''' <summary>
    ''' Kept at 1e-6 or above by its setter; the constructor starts it at 1.
    ''' </summary>
    Private mfNormConst As Single
    ''' <summary>
    ''' Output limit in percent, kept within 0 to 100. It starts at 100, so a new loop's output is
    ''' not scaled down.
    ''' </summary>
    Private mfOutputMult As Single
    ''' <summary>
    ''' Its setter keeps it above 0.001 by replacing smaller values with 1. It is a divisor in
    ''' SetSpan for analog loops and in TMFCMix, where it also caps the flow setpoint.
    ''' </summary>
    Private mfOnMdScale As Single
    ''' <summary>
    ''' Channel values produced by TranslateOutputs. B is written only by the actions that use a
    ''' second channel, so under the other actions it keeps its last value.
    ''' </summary>
    Private mfTransOutA As Single
    Private mfTransOutB As Single
    Private mfAgitBoostStart As Single
    Private mfAgitBoostInc As Single
    Private miPWMPeriod As Integer
    Private meOutAction As Action
    Private meInType As InType
    Private meOutTypeA As OutType
    Private meOutTypeB As OutType
    Private meAuxAction As Action
    Private meAuxOutType As OutType
    ''' <summary>
    ''' Module and device numbers for the input, outputs A and B, and the aux output. The value -1
    ''' means unassigned, as set by the constructor and by the serial branches of the release
    ''' methods. Input device numbers 4 to 7 also select the gas in GetMixLoopGas and TMFCMix.
    ''' </summary>
    Private miInpModule As Integer
    Private miOutAModule As Integer
    Private miOutBModule As Integer
    Private miAuxModule As Integer
    Private miInpDev As Integer
    Private miOutADev As Integer
    Private miOutBDev As Integer
    Private miAuxOutDev As Integer
    ''' <summary>
    ''' Index of the loop whose output drives this loop's setpoint. CalcSetpoint uses it only when
    ''' it is 0 to 31 and mbCascEnable is set, so the default of -1 turns cascade off.
    ''' </summary>
    Private miCascadeFrom As Integer
    ''' <summary>
    ''' Cascade mapping used by CalcSetpoint. Offset and gain turn the master's output percent into
    ''' a 0..1 fraction, and the low and high limits bound the resulting setpoint.
    ''' </summary>
    Private mfCascOffset As Single
    Private mfCascGain As Single
    Private mfCascLoLim As Single
    Private mfCascHiLim As Single
    ''' <summary>
    ''' True maps the cascade fraction linearly between the cascade limits. False uses a square law
    ''' on the high limit, with the low limit as a floor.
    ''' </summary>
    Private mbCascLinear As Boolean
    Private mbmAmp020 As Boolean
    ''' <summary>
    ''' Raw reading taken at the zero standard, captured by SetZero and used as the zero point by
    ''' SetSpan.
    ''' </summary>
    Private miInputOffset As Integer
    ''' <summary>
    ''' Calibration zero and span gain. SetSpan derives mfCalGain from mfCalZero, so the zero has to
    ''' be set first.
    ''' </summary>
    Private mfCalZero As Single
    Private mfCalGain As Single
    ''' <summary>
    ''' Last raw input count. SetZero and SetSpan read it as the reading for the standard being
    ''' applied.
    ''' </summary>
    Private miRawInput As Integer
    Private mfSensitivity As Single

    'Private variables for PID computation
    Private miYIndex As Integer
    ''' <summary>
    ''' Batch counter that cycles 0, 1, 2; the derivative is updated only when it is 0.
    ''' </summary>
    Private miDerCnt As Integer
    ''' <summary>
    ''' Running sums over the derivative window. mfYSum is the sum of the ten samples, and mfXYSum
    ''' is the sum of each sample times its position, with the oldest at 0 and the newest at 9.
    ''' </summary>
    Private mfYSum As Double
    Private mfXYSum As Double
    ''' <summary>
    ''' Ten-slot circular buffer (indices 0 to 9) of normalized errors. miYIndex points at the
    ''' oldest sample, which the next one overwrites.
    ''' </summary>
    Private mfYData(9) As Double

    'Parent controller object
    Private moController As clsB310Controller

    'Women and Children First
    Private mMutex As Threading.Mutex

    'Properties added for CG3 system
    Private mdDispHiLim As Double
    ''' <summary>
    ''' Display, trend, alarm and pump settings. Their properties store them without taking the
    ''' mutex.
    ''' </summary>
    Private mdDispLoLim As Double
    Private miDecPlaces As Integer
    Private mbCascEnable As Boolean
    Private miDispNum As Integer
    Private miPumpAss As Integer
    Private mdPumpFlow As Double
    Private mdPumpTot As Double
    Private miTrendColor As Integer
    Private mdTrendLoLim As Double
    Private mdTrendHiLim As Double
    Private mdABSLoLim As Double
    Private mdABSHiLim As Double
    Private mbABSEnable As Boolean
    Private mbABSAudible As Boolean
    Private mdDEVLoLim As Double
    Private mdDEVHiLim As Double
    Private mbDEVEnable As Boolean
    Private mbDEVAudible As Boolean
    Private mbPrime As Boolean
    Private mPumpMode As Integer

    'Filtering
    Private mfFilterBand As Single
    Private mfFilterGain As Single
    Private mfFilterValue As Single

    'Serial PH/DO specific variables
    Private msSerConfigFile As String

    'Gas identifiers for the mixing TMFCs
    Private Const CarbonDioxide As Integer = 0
    ''' <summary>
    ''' Together with CarbonDioxide (0), these are the gas codes that GetMixLoopGas returns and
    ''' TMFCMix matches; -1 stands for no gas.
    ''' </summary>
    Private Const Nitrogen As Integer = 1
    Private Const Oxygen As Integer = 2
    Private Const Air As Integer = 3

#End Region

#Region "Public Properties"

    Public Property Active() As Boolean
        Get
            Active = Me.mbActive
        End Get
        Set(ByVal Value As Boolean)
            Me.mbActive = Value
        End Set
    End Property
    Public Property Primary() As Boolean
        Get
            Primary = mbPrimary
        End Get
        Set(ByVal Value As Boolean)
            Me.mbPrimary = Value
        End Set
    End Property
    Public Property EnableCalibration() As Boolean
        Get
            EnableCalibration = Me.mbEnableCal
        End Get
        Set(ByVal Value As Boolean)
            Me.mbEnableCal = Value
        End Set
    End Property
    Public Property CascadeEnable() As Boolean
        Get
            CascadeEnable = Me.mbCascEnable
        End Get
        Set(ByVal Value As Boolean)
            Me.mbCascEnable = Value
        End Set
    End Property
    Public Property ABSEnable() As Boolean
        Get
            ABSEnable = Me.mbABSEnable
        End Get
        Set(ByVal Value As Boolean)
            Me.mbABSEnable = Value
        End Set
    End Property
    Public Property ABSAudible() As Boolean
        Get
            ABSAudible = Me.mbABSAudible
        End Get
        Set(ByVal Value As Boolean)
            Me.mbABSAudible = Value
        End Set
    End Property
    Public Property DEVEnable() As Boolean
        Get
            DEVEnable = Me.mbDEVEnable
        End Get
        Set(ByVal Value As Boolean)
            Me.mbDEVEnable = Value
        End Set
    End Property
    Public Property DEVAudible() As Boolean
        Get
            DEVAudible = Me.mbDEVAudible
        End Get
        Set(ByVal Value As Boolean)
            Me.mbDEVAudible = Value
        End Set
    End Property
    Public ReadOnly Property LpNumber() As Integer
        Get
            LpNumber = Me.miLpNumber
        End Get
    End Property
    ''' <summary>
    ''' The setter takes the mutex so a change cannot land partway through a control pass, which
    ''' holds the same mutex for its whole run.
    ''' </summary>
    Public Property CascLinear() As Boolean
        Get
            CascLinear = Me.mbCascLinear
        End Get
        Set(ByVal Value As Boolean)
            Me.mMutex.WaitOne()
            Me.mbCascLinear = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property LpName() As String
        Get
            LpName = Me.msName
        End Get
        Set(ByVal Value As String)
            Me.msName = Value
        End Set
    End Property
    Public Property Units() As String
        Get
            Units = Me.msUnits
        End Get
        Set(ByVal Value As String)
            Me.msUnits = Value
        End Set
    End Property
    ''' <summary>
    ''' Changing the type does not re-apply the type-dependent clamps of AgitBoostStart,
    ''' AgitBoostInc or Sensitivity to values already stored.
    ''' </summary>
    Public Property LoopType() As LpType
        Get
            LoopType = Me.meLpType
        End Get
        Set(ByVal Value As LpType)
            Me.mMutex.WaitOne()
            Me.meLpType = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property ControlMode() As ContMode
        Get
            ControlMode = Me.meContMode
        End Get
        Set(ByVal Value As ContMode)
            Me.mMutex.WaitOne()
            Me.meContMode = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    ''' <summary>
    ''' Returns the filtered value mfFilterValue, not mfCurrVal.
    ''' </summary>
    Public ReadOnly Property CurrValue() As Single
        Get
            Me.mMutex.WaitOne()
            CurrValue = Me.mfFilterValue
            Me.mMutex.ReleaseMutex()
        End Get
    End Property
    ''' <summary>
    ''' Zero is stored as is and skips the limits, the same way CalcSetpoint treats zero; other
    ''' values are clamped. With limits 20 to 40, a request of 50 stores 40 and a request of 10
    ''' stores 20. Changing the limits later does not re-clamp the stored value until CalcSetpoint
    ''' runs.
    ''' </summary>
    Public Property SetPoint() As Single
        Get
            Me.mMutex.WaitOne()
            SetPoint = Me.mfSetPt
            Me.mMutex.ReleaseMutex()
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            If Value = 0 Then
                Me.mfSetPt = 0
            ElseIf Value > Me.mfSPHiLim Then
                Me.mfSetPt = Me.mfSPHiLim
            ElseIf Value < Me.mfSPLoLim Then
                Me.mfSetPt = Me.mfSPLoLim
            Else
                Me.mfSetPt = Value
            End If
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public ReadOnly Property OutPercent() As Single
        Get
            Me.mMutex.WaitOne()
            OutPercent = Me.mfOutPcnt
            Me.mMutex.ReleaseMutex()
        End Get
    End Property
    Public Property SPHighLimit() As Single
        Get
            SPHighLimit = Me.mfSPHiLim
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfSPHiLim = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property SPLowLimit() As Single
        Get
            SPLowLimit = Me.mfSPLoLim
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfSPLoLim = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property PGain() As Single
        Get
            PGain = Me.mfPGain
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfPGain = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property IGain() As Single
        Get
            IGain = Me.mfIGain
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfIGain = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public ReadOnly Property Integral() As Single
        Get
            Me.mMutex.WaitOne()
            Integral = Me.mfIntegral
            Me.mMutex.ReleaseMutex()
        End Get
    End Property
    Public Property DGain() As Single
        Get
            DGain = Me.mfDGain
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfDGain = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property DeadBand() As Single
        Get
            DeadBand = Me.mfDeadBand
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfDeadBand = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    ''' <summary>
    ''' Anything below 1e-6, including zero and negatives, is stored as 1e-6, so the value stays
    ''' positive.
    ''' </summary>
    Public Property NormConst() As Single
        Get
            NormConst = Me.mfNormConst
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            If Value < 1.0E-06 Then
                Me.mfNormConst = 1.0E-06!
            Else
                Me.mfNormConst = Value
            End If
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property FilterBand() As Single
        Get
            FilterBand = Me.mfFilterBand
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfFilterBand = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property FilterGain() As Single
        Get
            FilterGain = Me.mfFilterGain
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfFilterGain = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    ''' <summary>
    ''' Clamps to 0..100 (150 stores 100, -5 stores 0). It then forwards the clamped value to the
    ''' controller when this loop drives CO2: as the CO2 multiplier in the TMFC cases, or as the
    ''' overlay CO2 maximum for a gas overlay loop on output A device 7. The controller is called
    ''' while this loop's mutex is still held.
    ''' </summary>
    Public Property OutputMult() As Single
        Get
            OutputMult = Me.mfOutputMult
        End Get
        Set(ByVal Value As Single)
            Dim iGasMixMode As Integer
            Dim iNumTMFCs As Integer

            Me.mMutex.WaitOne()
            If Value > 100 Then
                Me.mfOutputMult = 100
            ElseIf Value < 0 Then
                Me.mfOutputMult = 0
            Else
                Me.mfOutputMult = Value
            End If

            ' Mix mode and TMFC count are read fresh on each call, so the CO2 match below reflects
            ' the configuration at the time of the call.
            iGasMixMode = moController.GasMixMode
            iNumTMFCs = GetNumTMFCs()

            'Assumption: Output mult of TMFC is always limiting 'CO2 TMFC' output in gas mixing mode

            '*** Case set 1, Analog output on CO2 TMFC ***
            If ((meLpType = LpType.LT_GAS) And (miOutADev = 0)) Or _
               ((meLpType = LpType.LT_ANALOG) And (iGasMixMode = 5) And (miInpDev = 7)) Or _
               ((meLpType = LpType.LT_ANALOG) And (iGasMixMode = 1) And (iNumTMFCs = 4) And (miInpDev = 7)) Or _
               ((meLpType = LpType.LT_ANALOG) And (iGasMixMode = 1) And (iNumTMFCs = 3) And (miInpDev = 6)) Then
                ' The analog cases are the same mode, TMFC count and device combinations that
                ' GetMixLoopGas maps to CarbonDioxide. VB's And and Or evaluate every operand.
                Call moController.SetCO2Mult(mfOutputMult)

                '*** Case set 2, Pump controlled ***
            ElseIf (meLpType = LpType.LT_GASOVLY) And (miOutADev = 7) Then
                Call moController.SetOvlCO2Max(mfOutputMult)
            End If
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    ''' <summary>
    ''' Values at or below 0.001 become 1, which keeps this divisor in SetSpan and TMFCMix away from
    ''' zero.
    ''' </summary>
    Public Property OnModeScale() As Single
        Get
            OnModeScale = Me.mfOnMdScale
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            If Value <= 0.001 Then
                Me.mfOnMdScale = 1
            Else
                Me.mfOnMdScale = Value
            End If
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    ''' <summary>
    ''' SSPH and SSDO loops accept any value, and all other types clamp to 0..40. The check reads
    ''' meLpType at the time of the call, so LoopType should be set first.
    ''' </summary>
    Public Property AgitBoostStart() As Single
        Get
            AgitBoostStart = Me.mfAgitBoostStart
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            If meLpType = LpType.LT_SSPH Or meLpType = LpType.LT_SSDO Then
                Me.mfAgitBoostStart = Value
            Else
                If Value > 40 Then
                    Me.mfAgitBoostStart = 40
                ElseIf Value < 0 Then
                    Me.mfAgitBoostStart = 0
                Else
                    Me.mfAgitBoostStart = Value
                End If
            End If
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    ''' <summary>
    ''' Same scheme as AgitBoostStart, with a 0..5 range for other loop types; for example, 7 stores
    ''' 5 and -1 stores 0.
    ''' </summary>
    Public Property AgitBoostInc() As Single
        Get
            AgitBoostInc = Me.mfAgitBoostInc
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            If meLpType = LpType.LT_SSPH Or meLpType = LpType.LT_SSDO Then
                Me.mfAgitBoostInc = Value
            Else
                If Value > 5 Then
                    Me.mfAgitBoostInc = 5
                ElseIf Value < 0 Then
                    Me.mfAgitBoostInc = 0
                Else
                    Me.mfAgitBoostInc = Value
                End If
            End If
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property mAmp0To20() As Boolean
        Get
            mAmp0To20 = Me.mbmAmp020
        End Get
        Set(ByVal Value As Boolean)
            Me.mMutex.WaitOne()
            Me.mbmAmp020 = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    ''' <summary>
    ''' Also pushes the period to the controller, as GasMixPeriod for LT_GAS or GasOvlyMixPeriod for
    ''' LT_GASOVLY; other types only store it.
    ''' </summary>
    Public Property PWMPeriod() As Integer
        Get
            PWMPeriod = Me.miPWMPeriod
        End Get
        Set(ByVal Value As Integer)
            Me.mMutex.WaitOne()
            Me.miPWMPeriod = Value
            If meLpType = LpType.LT_GAS Then
                moController.GasMixPeriod = Value
            ElseIf meLpType = LpType.LT_GASOVLY Then
                moController.GasOvlyMixPeriod = Value
            End If
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    ''' <summary>
    ''' Read-only here; the value changes through the device assignment and release methods.
    ''' </summary>
    Public ReadOnly Property InputType() As InType
        Get
            InputType = Me.meInType
        End Get
    End Property
    Public ReadOnly Property OutputTypeA() As OutType
        Get
            OutputTypeA = Me.meOutTypeA
        End Get
    End Property
    Public ReadOnly Property OutputTypeB() As OutType
        Get
            OutputTypeB = Me.meOutTypeB
        End Get
    End Property
    Public ReadOnly Property AuxOutType() As OutType
        Get
            AuxOutType = Me.meAuxOutType
        End Get
    End Property
    Public ReadOnly Property InputModule() As Integer
        Get
            InputModule = Me.miInpModule
        End Get
    End Property
    Public ReadOnly Property OutputModuleA() As Integer
        Get
            OutputModuleA = Me.miOutAModule
        End Get
    End Property
    Public ReadOnly Property OutputModuleB() As Integer
        Get
            OutputModuleB = Me.miOutBModule
        End Get
    End Property
    Public ReadOnly Property AuxOutputModule() As Integer
        Get
            AuxOutputModule = Me.miAuxModule
        End Get
    End Property
    Public ReadOnly Property InputDevice() As Integer
        Get
            InputDevice = Me.miInpDev
        End Get
    End Property
    Public ReadOnly Property OutputADevice() As Integer
        Get
            OutputADevice = Me.miOutADev
        End Get
    End Property
    Public ReadOnly Property OutputBDevice() As Integer
        Get
            OutputBDevice = Me.miOutBDev
        End Get
    End Property
    Public ReadOnly Property AuxOutputDevice() As Integer
        Get
            AuxOutputDevice = Me.miAuxOutDev
        End Get
    End Property
    Public Property OutputAction() As Action
        Get
            OutputAction = Me.meOutAction
        End Get
        Set(ByVal Value As Action)
            Me.mMutex.WaitOne()
            Me.meOutAction = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property AuxOutAction() As Action
        Get
            AuxOutAction = Me.meAuxAction
        End Get
        Set(ByVal Value As Action)
            Me.mMutex.WaitOne()
            Me.meAuxAction = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property CascadeFrom() As Integer
        Get
            CascadeFrom = Me.miCascadeFrom
        End Get
        Set(ByVal Value As Integer)
            Me.mMutex.WaitOne()
            Me.miCascadeFrom = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property CascadeOffset() As Single
        Get
            CascadeOffset = Me.mfCascOffset
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfCascOffset = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property CascadeGain() As Single
        Get
            CascadeGain = Me.mfCascGain
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfCascGain = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property CascadeLoLim() As Single
        Get
            CascadeLoLim = Me.mfCascLoLim
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfCascLoLim = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property CascadeHiLim() As Single
        Get
            CascadeHiLim = Me.mfCascHiLim
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfCascHiLim = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property InputOffset() As Integer
        Get
            InputOffset = Me.miInputOffset
        End Get
        Set(ByVal Value As Integer)
            Me.mMutex.WaitOne()
            Me.miInputOffset = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property DecimalPlaces() As Integer
        Get
            DecimalPlaces = Me.miDecPlaces
        End Get
        Set(ByVal Value As Integer)
            Me.miDecPlaces = Value
        End Set
    End Property
    Public Property DisplayNumber() As Integer
        Get
            DisplayNumber = Me.miDispNum
        End Get
        Set(ByVal Value As Integer)
            Me.miDispNum = Value
        End Set
    End Property
    Public Property TrendColor() As Integer
        Get
            TrendColor = Me.miTrendColor
        End Get
        Set(ByVal Value As Integer)
            Me.miTrendColor = Value
        End Set
    End Property
    Public Property PumpAssign() As Integer
        Get
            PumpAssign = Me.miPumpAss
        End Get
        Set(ByVal Value As Integer)
            Me.miPumpAss = Value
        End Set
    End Property
    Public Property PumpMode() As Integer
        Get
            PumpMode = Me.mPumpMode
        End Get
        Set(ByVal Value As Integer)
            Me.mPumpMode = Value
        End Set
    End Property
    Public Property Prime() As Boolean
        Get
            Prime = Me.mbPrime
        End Get
        Set(ByVal Value As Boolean)
            Me.mbPrime = Value
        End Set
    End Property
    Public Property ZeroStandard() As Single
        Get
            ZeroStandard = Me.mfCalZero
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfCalZero = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property CalSpanGain() As Single
        Get
            CalSpanGain = Me.mfCalGain
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            Me.mfCalGain = Value
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property DisplayHighLimit() As Double
        Get
            DisplayHighLimit = Me.mdDispHiLim
        End Get
        Set(ByVal Value As Double)
            Me.mdDispHiLim = Value
        End Set
    End Property
    Public Property DisplayLowLimit() As Double
        Get
            DisplayLowLimit = Me.mdDispLoLim
        End Get
        Set(ByVal Value As Double)
            Me.mdDispLoLim = Value
        End Set
    End Property
    Public Property TrendHighLimit() As Double
        Get
            TrendHighLimit = Me.mdTrendHiLim
        End Get
        Set(ByVal Value As Double)
            Me.mdTrendHiLim = Value
        End Set
    End Property
    Public Property TrendLowLimit() As Double
        Get
            TrendLowLimit = Me.mdTrendLoLim
        End Get
        Set(ByVal Value As Double)
            Me.mdTrendLoLim = Value
        End Set
    End Property
    Public Property ABSHighLimit() As Double
        Get
            ABSHighLimit = Me.mdABSHiLim
        End Get
        Set(ByVal Value As Double)
            Me.mdABSHiLim = Value
        End Set
    End Property
    Public Property ABSLowLimit() As Double
        Get
            ABSLowLimit = Me.mdABSLoLim
        End Get
        Set(ByVal Value As Double)
            Me.mdABSLoLim = Value
        End Set
    End Property
    Public Property DEVHighLimit() As Double
        Get
            DEVHighLimit = Me.mdDEVHiLim
        End Get
        Set(ByVal Value As Double)
            Me.mdDEVHiLim = Value
        End Set
    End Property
    Public Property DEVLowLimit() As Double
        Get
            DEVLowLimit = Me.mdDEVLoLim
        End Get
        Set(ByVal Value As Double)
            Me.mdDEVLoLim = Value
        End Set
    End Property
    Public Property PumpCalFlowRate() As Double
        Get
            PumpCalFlowRate = Me.mdPumpFlow
        End Get
        Set(ByVal Value As Double)
            Me.mdPumpFlow = Value
        End Set
    End Property
    Public Property PumpTotalFlowRate() As Double
        Get
            PumpTotalFlowRate = Me.mdPumpTot
        End Get
        Set(ByVal Value As Double)
            Me.mdPumpTot = Value
        End Set
    End Property
    Public ReadOnly Property RawInput() As Integer
        Get
            Me.mMutex.WaitOne()
            RawInput = Me.miRawInput
            Me.mMutex.ReleaseMutex()
        End Get
    End Property
    ''' <summary>
    ''' SSPH and SSDO loops store any value, and other types clamp to 0..100, so 120 stores 100.
    ''' </summary>
    Public Property Sensitivity() As Single
        Get
            Sensitivity = Me.mfSensitivity
        End Get
        Set(ByVal Value As Single)
            Me.mMutex.WaitOne()
            If meLpType = LpType.LT_SSPH Or meLpType = LpType.LT_SSDO Then
                mfSensitivity = Value
            Else
                If Value > 100 Then
                    Me.mfSensitivity = 100
                ElseIf Value < 0 Then
                    Me.mfSensitivity = 0
                Else
                    Me.mfSensitivity = Value
                End If
            End If
            Me.mMutex.ReleaseMutex()
        End Set
    End Property
    Public Property SerialConfigFile() As String
        Get
            SerialConfigFile = msSerConfigFile
        End Get
        Set(ByVal Value As String)
            msSerConfigFile = Value
        End Set
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Works only while calibration is enabled. For SSPH loops the zero is shifted by the gap
    ''' between the standard and the current value: zero 0.5, standard 7.0 and current 6.8 give a
    ''' new zero of 0.7. For other loops the standard is stored and the present raw reading becomes
    ''' the input offset that SetSpan measures from.
    ''' </summary>
    Public Sub SetZero(ByVal ZeroStd As Single)
        Try
            If Me.mbEnableCal Then
                Me.mMutex.WaitOne()
                If Me.meLpType = LpType.LT_SSPH Then
                    Me.mfCalZero = Me.mfCalZero + ZeroStd - Me.mfCurrVal
                Else
                    Me.mfCalZero = ZeroStd
                    Me.miInputOffset = Me.miRawInput
                End If
                Me.mMutex.ReleaseMutex()
            End If
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.SetZero. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
            Me.mMutex.ReleaseMutex()
        End Try
    End Sub
    ''' <summary>
    ''' Derives the span gain from the raw counts between the zero point and the current reading. A
    ''' zero of 0 at offset 200 and a span of 100 at raw 1200 give (100-0)/(1200-200) = 0.1. Analog
    ''' loops divide that further by mfOnMdScale. SetZero should be called first.
    ''' </summary>
    Public Sub SetSpan(ByVal Span As Single)
        Try
            If Me.mbEnableCal Then
                Me.mMutex.WaitOne()
                ' When the raw input still equals the offset, the gain is left unchanged, which
                ' avoids a division by zero.
                If Not Me.miRawInput = Me.miInputOffset Then
                    If Me.meLpType = LpType.LT_ANALOG Then
                        Me.mfCalGain = (Span - Me.mfCalZero) / (((Me.miRawInput - Me.miInputOffset))) / Me.mfOnMdScale
                    Else
                        Me.mfCalGain = (Span - Me.mfCalZero) / (Me.miRawInput - Me.miInputOffset)
                    End If
                End If
                Me.mMutex.ReleaseMutex()
            End If
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.SetSpan. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
            Me.mMutex.ReleaseMutex()
        End Try
    End Sub
    ''' <summary>
    ''' Serial-style loops (serial, SSDO, SSPH and GSESCALE) just clear their input fields to -1 and
    ''' IT_NONE. Every other type hands its current module and device to AssignInputDev with
    ''' IT_NONE.
    ''' </summary>
    Public Sub ReleaseInputDevice()
        Try
            ' handle serial case
            If Me.meLpType = LpType.LT_SERIAL _
                Or Me.meLpType = LpType.LT_SSDO Or Me.meLpType = LpType.LT_SSPH Or Me.meLpType = LpType.LT_GSESCALE Then
                Me.miInpModule = -1
                Me.miInpDev = -1
                Me.meInType = InType.IT_NONE
                Exit Sub
            End If

            Me.AssignInputDev(Me.miInpModule, Me.miInpDev, InType.IT_NONE)
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.ReleaseInputDevice. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Only LT_SERIAL takes the direct-clear path here; every other type goes through
    ''' AssignOutputDevA.
    ''' </summary>
    Public Sub ReleaseOutputDevA()
        Try
            ' handle serial case
            If Me.meLpType = LpType.LT_SERIAL Then
                Me.miOutAModule = -1
                Me.miOutADev = -1
                Me.meOutTypeA = OutType.OT_NONE
                Exit Sub
            End If

            Me.AssignOutputDevA(Me.miOutAModule, Me.miOutADev, OutType.OT_NONE)
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.ReleaseOutputDevA. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike input and output A, this goes through AssignOutputDevB for every loop type, with no
    ''' serial shortcut.
    ''' </summary>
    Public Sub ReleaseOutputDevB()
        Try
            Me.AssignOutputDevB(Me.miOutBModule, Me.miOutBDev, OutType.OT_NONE)
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.ReleaseOutputDevB. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
        End Try
    End Sub
    Public Sub ReleaseAuxOutDev()
        Try
            Me.AssignAuxOutDev(Me.miAuxModule, Me.miAuxOutDev, OutType.OT_NONE)
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.ReleaseAuxOutDev. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Friend methods"

    ''' <summary>
    ''' One control pass, run entirely under the loop's mutex, so setters called from other threads
    ''' wait until it ends. CalcSetpoint settles mfSetPt first. TranslateOutputs then reads
    ''' mfOutPcnt and mfSetPt after the steps that may change them, and SendOutputs runs last.
    ''' </summary>
    Friend Sub RunControl()
        Try
            ' An inactive loop skips the pass without taking the mutex.
            If Not Me.mbActive Then Exit Sub

            Me.mMutex.WaitOne()
            ' When a logger is set, each step is logged at INFO before it runs, so the log shows
            ' which step was started last.
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.INFO, clsQUAVOVEXEventLogger.LogTargets.FILE, "Run CalcSetpoint")
            Call Me.CalcSetpoint()
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.INFO, clsQUAVOVEXEventLogger.LogTargets.FILE, "Run ScaleInput")
            Call Me.ScaleInput()
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.INFO, clsQUAVOVEXEventLogger.LogTargets.FILE, "Run Control")
            Call Me.Control()
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.INFO, clsQUAVOVEXEventLogger.LogTargets.FILE, "Run TranslateOutputs")
            Call Me.TranslateOutputs()
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.INFO, clsQUAVOVEXEventLogger.LogTargets.FILE, "Run SendOutputs")
            Call Me.SendOutputs()
            Me.mMutex.ReleaseMutex()
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.RunControl. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
            Me.mMutex.ReleaseMutex()
        End Try
    End Sub

#End Region

#Region "Private methods"

    ''' <summary>
    ''' For an enabled cascade, turns the master loop's output percent into a 0..1 fraction and then
    ''' into a setpoint. In every case it then clamps the setpoint to the setpoint limits unless the
    ''' setpoint is zero.
    ''' </summary>
    Private Sub CalcSetpoint()
        Dim objLoop As clsB310Loop
        Dim SPPercent As Single

        Try
            'Processing for Cascade loops
            If (Me.miCascadeFrom >= 0) And (Me.miCascadeFrom < 32) And Me.mbCascEnable Then
                ' Reading objLoop.OutPercent takes that loop's own mutex while this loop's mutex
                ' is held.
                objLoop = moController.Loops(Me.miCascadeFrom)
                ' Example: master output 60, offset 20 and gain 1.5 give (60-20)*1.5*0.01 = 0.6.
                ' Results outside 0..1 are clamped, so a master output of 100 would give 1.
                SPPercent = (objLoop.OutPercent - Me.mfCascOffset) * CDbl(Me.mfCascGain) * 0.01
                If SPPercent > 1.0! Then
                    SPPercent = 1.0!
                ElseIf SPPercent < 0.0! Then
                    SPPercent = 0.0!
                End If
                If Me.mbCascLinear Then
                    ' With cascade limits 10 and 50 and a fraction of 0.6, the setpoint is 10 +
                    ' 40*0.6 = 34.
                    Me.mfSetPt = Me.mfCascLoLim + (Me.mfCascHiLim - Me.mfCascLoLim) * SPPercent
                Else
                    ' Square law: a fraction of 0.6 with high limit 50 gives 0.36*50 = 18. A
                    ' fraction of 0.3 gives 4.5, which is below a low limit of 10, so the floor
                    ' below applies.
                    Me.mfSetPt = SPPercent * SPPercent * Me.mfCascHiLim
                    If Me.mfSetPt < Me.mfCascLoLim Then
                        ' 100*sqrt(lo/hi)/gain is the master output above the offset at which the
                        ' square law reaches the low limit. With limits 10 and 50 and gain 1.5
                        ' that is about 29.8, and LimitIntegral raises objLoop's integral to at
                        ' least that value.
                        Me.mfSetPt = Me.mfCascLoLim
                        ' calculate and set value for integral offset in the slave loop for
                        ' zero slave error
                        objLoop.LimitIntegral((100.0! * Math.Sqrt(Me.mfCascLoLim / Me.mfCascHiLim)) / Me.mfCascGain)
                    End If
                End If
            End If

            ' Make sure setpoing within allowed limits.  A setpoint of zero will almost
            ' always put the loop off.  In this case we do not need to make sure the limits
            ' are not violated
            If Me.mfSetPt = 0 Then
                Exit Sub
            ElseIf Me.mfSetPt > Me.mfSPHiLim Then
                Me.mfSetPt = Me.mfSPHiLim
            ElseIf Me.mfSetPt < Me.mfSPLoLim Then
                Me.mfSetPt = Me.mfSPLoLim
            End If
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.CalcSetpoint. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Splits the mixed gas flow among the TMFC loops. It first scans all 32 loops for those in
    ''' CM_MIX and notes which gases they control. It then derives percent shares for CO2, N2, O2
    ''' and air from the controller's pH and DO outputs and the mix mode. Finally, if this loop's
    ''' input device matches a gas whose loop is mixing, it sets this loop's setpoint and output
    ''' percent from that gas's share.
    ''' </summary>
    Private Sub TMFCMix()
        Dim iMixLoopGas As Integer
        Dim bCO2Loop As Boolean
        Dim bO2Loop As Boolean
        Dim bN2Loop As Boolean
        Dim bAirLoop As Boolean

        bAirLoop = False
        bO2Loop = False
        bN2Loop = False
        bCO2Loop = False

        Try
            ' Inputs come from the controller on each call: the TMFC count, the pH and DO outputs,
            ' and the gas mix mode.
            Dim iNumTMFCs As Integer = GetNumTMFCs()
            Dim fpHOut As Single = moController.pHOut
            Dim fDOOut As Single = moController.DOOut
            Dim iGasMixMode As Integer = moController.GasMixMode

            Dim fO2Flow As Single
            Dim fCO2Flow As Single
            Dim fN2Flow As Single
            Dim fAIRFlow As Single

            ' See if any loops are configured for gas mixing control
            'Find out which TMFC loop is being Masterd and
            'its output percent
            For i As Integer = 0 To 31
                ' GetMixLoopGas returns -1 for non-analog loops, aux inputs and unmapped devices,
                ' so only gas TMFC loops can set a flag.
                iMixLoopGas = Me.GetMixLoopGas(i)
                If iMixLoopGas >= 0 And moController.Loops(i).ControlMode = ContMode.CM_MIX Then
                    Select Case iMixLoopGas
                        Case CarbonDioxide
                            bCO2Loop = True
                        Case Nitrogen
                            bN2Loop = True
                        Case Oxygen
                            bO2Loop = True
                        Case Air
                            bAirLoop = True
                        Case Else
                            Exit Select
                    End Select
                End If
            Next i

            'for CO2 O2 and N2 case
            If iGasMixMode = 1 Or iGasMixMode = 5 Then

                ' bounded check of co2_mult*CO2 / total_co2 + N2 + O2 < 1
                If moController.CO2Mult < moController.MixTotalFlow Then
                    ' The CO2 share comes from the negated pH output, scaled by
                    ' CO2Mult/MixTotalFlow while CO2Mult is below the total. A pH output of -40
                    ' with CO2Mult 20 and total 100 gives 8. A positive pH output gives a negative
                    ' share, which is floored at 0.
                    fCO2Flow = CSng(-1.0 * fpHOut * (moController.CO2Mult / moController.MixTotalFlow))
                Else
                    fCO2Flow = CSng(-1.0 * fpHOut)
                End If
                If fCO2Flow < 0 Then
                    fCO2Flow = 0
                End If
            Else
                ' Outside modes 1 and 5 there is no CO2 share, so the N2 and O2 formulas below see
                ' 0.
                fCO2Flow = 0
            End If

            ' calculate output for the n2 tbrc
            If iGasMixMode = 3 Or iGasMixMode = 4 Or iGasMixMode = 5 Then
                ' N2 takes the negated DO output minus the CO2 share: a DO output of -20 with CO2
                ' at 8 gives 12. A positive DO output floors it at 0.
                fN2Flow = CSng(-1.0 * fDOOut - fCO2Flow)

                ' dont allow negative values
                If fN2Flow < 0 Then
                    fN2Flow = 0
                End If
            Else
                ' An N2 share exists only in modes 3, 4 and 5.
                fN2Flow = 0
            End If

            ' calculate output for the o2 tmfc
            If fDOOut > 0 Then
                ' With a positive DO output, O2 is that output plus a quarter of the CO2 share (DO
                ' 10 and CO2 8 give 12). Otherwise it is a quarter of their sum, floored at 0 (DO
                ' -20 and CO2 8 give -3, so 0).
                fO2Flow = CSng(fDOOut + 1.0 / 4.0 * fCO2Flow)
            Else
                fO2Flow = CSng(1.0 / 4.0 * (fDOOut + fCO2Flow))
                If fO2Flow < 0 Then
                    fO2Flow = 0
                End If
            End If

            ' check to make sure co2  + o2 <= 100%

            If fCO2Flow + fO2Flow > 100.0! Then
                ' Trims O2 so that CO2 plus O2 never exceeds 100.
                fO2Flow = 100.0! - fCO2Flow
            End If

            ' calculate output from the air tmfc
            If iGasMixMode = 1 Or iGasMixMode = 4 Or iGasMixMode = 5 Then
                ' Air takes whatever is left: CO2 8, N2 0 and O2 12 leave 80 for air. A negative
                ' remainder becomes 0.
                fAIRFlow = 100.0! - fCO2Flow - fN2Flow - fO2Flow
                If fAIRFlow < 0 Then
                    fAIRFlow = 0
                End If
            Else
                ' An air share exists only in modes 1, 4 and 5.
                fAIRFlow = 0
            End If

            'if the loops are on auto what should the tmfc setpoint be
            If miInpDev = 5 And bO2Loop Then
                ' Share percent times total flow, capped at mfOnMdScale. The output percent is
                ' then the setpoint as a share of that scale: 12 percent of a total of 100 gives
                ' setpoint 12, and with a scale of 50 that is 24 percent.
                mfSetPt = CSng(fO2Flow / 100 * moController.MixTotalFlow)
                If mfSetPt > mfOnMdScale Then
                    mfSetPt = mfOnMdScale
                End If
                mfOutPcnt = CSng((mfSetPt / mfOnMdScale) * 100.0)
            ElseIf (iNumTMFCs > 2 And miInpDev = 6 And iGasMixMode <> 1 Or _
                           iNumTMFCs = 2 And miInpDev = 4 And iGasMixMode = 3) And bN2Loop Then
                ' And binds tighter than Or. This branch therefore covers more than two TMFCs on
                ' device 6 outside mode 1, or exactly two TMFCs on device 4 in mode 3, and in
                ' either case only while an N2 loop is mixing.
                mfSetPt = CSng(fN2Flow / 100 * moController.MixTotalFlow)
                If mfSetPt > mfOnMdScale Then
                    mfSetPt = mfOnMdScale
                End If
                mfOutPcnt = CSng((mfSetPt / mfOnMdScale) * 100.0)
            ElseIf miInpDev = 4 And iGasMixMode <> 3 And bAirLoop Then
                ' Device 4 is air except in mode 3, where GetMixLoopGas maps it to nitrogen.
                mfSetPt = CSng(fAIRFlow / 100 * moController.MixTotalFlow)
                If mfSetPt > mfOnMdScale Then
                    mfSetPt = mfOnMdScale
                End If
                mfOutPcnt = CSng((mfSetPt / mfOnMdScale) * 100.0)
            ElseIf ((miInpDev = 6 And iGasMixMode = 1 And iNumTMFCs = 3) Or _
                           (miInpDev = 7 And (iGasMixMode = 1 Or iGasMixMode = 5))) And bCO2Loop Then
                ' Device 6 is CO2 only in mode 1 with three TMFCs, and device 7 is CO2 in modes 1
                ' and 5, matching GetMixLoopGas.
                mfSetPt = CSng(fCO2Flow / 100 * moController.MixTotalFlow)
                If mfSetPt > mfOnMdScale Then
                    mfSetPt = mfOnMdScale
                End If
                mfOutPcnt = CSng((mfSetPt / mfOnMdScale) * 100.0)
            End If
        Catch ex As Exception
            MsgBox("Error in TMFCMix: " & ex.ToString)
        End Try
    End Sub
    Private Sub TranslateOutputs()
        Try
            'if the loop is not a gas control loop do this check
            If (Me.meLpType <> LpType.LT_GAS) And (Me.meLpType <> LpType.LT_GASOVLY) And (Me.meLpType <> LpType.LT_ANALOG) Then
                ' Gas, gas overlay and analog loops skip this scaling. Other types are scaled in
                ' place, so an output of 80 with a multiplier of 50 becomes 40 and stays 40 in
                ' mfOutPcnt.
                Me.mfOutPcnt = CSng(Me.mfOutPcnt * CDbl(Me.mfOutputMult) * 0.01)
            End If

            Select Case Me.meOutAction
                Case Action.AC_DIRECT
                    Me.mfTransOutA = Me.mfOutPcnt
                Case Action.AC_DIRECT_W_EN
                    Me.mfTransOutA = Me.mfOutPcnt
                    ' Channel B acts as an enable: 100 whenever there is both a nonzero output and
                    ' a nonzero setpoint, otherwise 0.
                    If (Me.mfOutPcnt = 0.0#) Or (Me.mfSetPt = 0.0#) Then
                        Me.mfTransOutB = 0.0#
                    Else
                        Me.mfTransOutB = 100
                    End If
                Case Action.AC_REVERSE
                    ' Inverts the percent, so 30 gives 70.
                    Me.mfTransOutA = 100.0! - Me.mfOutPcnt
                Case Action.AC_CENTER_OFF
                    ' Maps -100..100 onto 0..100: -100 gives 0, 0 gives 50 and 100 gives 100.
                    Me.mfTransOutA = CSng((Me.mfOutPcnt + 100.0!) * 0.5)
                Case Action.AC_2CH_DIRECT
                    ' A positive output drives A, and a negative output drives B with its
                    ' magnitude, so -30 gives A 0 and B 30.
                    If Me.mfOutPcnt >= 0.0! Then
                        Me.mfTransOutA = Me.mfOutPcnt
                        Me.mfTransOutB = 0.0!
                    Else
                        Me.mfTransOutA = 0.0!
                        Me.mfTransOutB = -1.0! * Me.mfOutPcnt
                    End If
                Case Action.AC_2CH_COMP
                    ' With the loop off, both channels are forced to 0. Otherwise A and B move in
                    ' opposite directions around 50, so an output of 40 gives A 70 and B 30.
                    If Me.meContMode = ContMode.CM_OFF Then
                        Me.mfTransOutA = 0.0!
                        Me.mfTransOutB = 0.0!
                    Else
                        Me.mfTransOutA = CSng((Me.mfOutPcnt + 100.0!) * 0.5)
                        Me.mfTransOutB = CSng((100.0! - Me.mfOutPcnt) * 0.5)
                    End If
                Case Action.AC_2CH_OVERLP
                    If Me.meContMode = ContMode.CM_OFF Then
                        Me.mfTransOutA = 0.0!
                        Me.mfTransOutB = 0.0!
                    Else
                        ' The two channels overlap between -25 and 25. An output of 0 gives A and
                        ' B both 20, 75 gives A 80 and B 0, and -75 gives A 0 and B 80.
                        If Me.mfOutPcnt >= -25.0! Then
                            Me.mfTransOutA = CSng((Me.mfOutPcnt + 25.0!) * 0.8)
                        Else
                            Me.mfTransOutA = 0.0!
                        End If
                        If Me.mfOutPcnt <= 25.0! Then
                            Me.mfTransOutB = CSng((25.0! - Me.mfOutPcnt) * 0.8)
                        Else
                            Me.mfTransOutB = 0.0!
                        End If
                    End If
            End Select
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.TranslateOutputs. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Raises the integral to LoLim if it is lower and never lowers it. CalcSetpoint calls it on
    ''' the loop named by CascadeFrom, and it takes no mutex itself.
    ''' </summary>
    Friend Sub LimitIntegral(ByVal LoLim As Single)
        If LoLim > Me.mfIntegral Then
            Me.mfIntegral = LoLim
        End If
    End Sub
    ''' <summary>
    ''' Keeps a least-squares slope of the last ten normalized errors, updated only on every third
    ''' call.
    ''' </summary>
    Private Sub ComputeDerivative()
        Try
            ' batched calculation of derivative action
            If Me.miDerCnt = 0 Then
                ' update derivative y summation and sliding window y array
                Me.mfYSum = Me.mfYSum + Me.mfNormErr - Me.mfYData(Me.miYIndex)
                ' The new sample replaces the oldest one in both the running sum and the buffer
                ' before the index advances.
                Me.mfYData(Me.miYIndex) = Me.mfNormErr
                Me.miYIndex = Me.miYIndex + 1
                If Me.miYIndex > 9 Then
                    Me.miYIndex = 0
                End If

                ' update derivative x*y summation
                Me.mfXYSum = Me.mfXYSum + Me.mfNormErr * 10.0 - mfYSum

                ' update derivative action using a least squares calculation
                Dim iCtrlInt As Integer = moController.ControlTimerInterval \ 1000
                ' Shifting every sample down one position removes one copy of each kept sample
                ' from the x*y sum, and the newest sample enters at position 9, which is why that
                ' sum gains ten times the new sample minus the new y sum. 10*XYSum - 45*YSum is
                ' the numerator of a least-squares slope over positions 0 to 9, whose sum is 45.
                ' It is scaled by the derivative gain and divided by the control interval after
                ' whole-number division by 1000.
                Me.mfDerivative = CSng((10 * Me.mfXYSum - 45 * Me.mfYSum) * 0.0242424 * Me.mfDGain / iCtrlInt)
            End If

            ' update batch counter for derivative update
            Me.miDerCnt = Me.miDerCnt + 1
            ' The counter cycles 0, 1, 2, so the calls at counts 1 and 2 keep the last derivative.
            If Me.miDerCnt >= 3 Then
                Me.miDerCnt = 0
            End If
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.ComputeDerivate/ " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Constructor/Destructor"

    ' Public constructor
    Public Sub New(ByVal LPNum As Integer, ByVal objController As clsB310Controller)
        Dim i As Integer

        ' Every module and device starts at -1 (unassigned), the type at LT_NONE, the mode off and
        ' the loop inactive. A new loop therefore does nothing in RunControl until it is
        ' configured and activated. The output multiplier starts at 100 and the norm constant at
        ' 1.
        Try
            ' initialize a mutex for this loop
            Me.mMutex = New Threading.Mutex()

            ' remember link to owning contol 
            moController = objController

            ' initialize the loop instance data
            Me.miLpNumber = LPNum
            Me.meLpType = LpType.LT_NONE
            Me.meContMode = ContMode.CM_OFF
            Me.miCascadeFrom = -1
            Me.miInpModule = -1
            Me.miInpDev = -1
            Me.miOutAModule = -1
            Me.miOutBModule = -1
            Me.miOutADev = -1
            Me.miOutBDev = -1
            Me.miAuxModule = -1
            Me.miAuxOutDev = -1
            Me.mbActive = False

            ' initialize PID state information
            Me.miYIndex = 0
            Me.miDerCnt = 0
            Me.mfYSum = 0.0!
            Me.mfXYSum = 0.0!

            Me.mfPGain = 0.0!
            Me.mfIGain = 0.0!
            Me.mfDGain = 0.0!
            Me.mfDeadBand = 0.0!
            Me.mfNormConst = 1.0!
            Me.mfOutputMult = 100.0!
            Me.mfFilterValue = 0
            Me.mfAgitBoostStart = 8.0!
            Me.mfAgitBoostInc = 0.5!
            Me.mbmAmp020 = False
            Me.mdDispHiLim = 100
            Me.mdDispLoLim = 0
            Me.miDecPlaces = 1
            Me.mbCascEnable = False
            Me.miDispNum = 0
            Me.miPumpAss = 0
            Me.mdPumpFlow = 0
            Me.mdPumpTot = 0
            Me.miTrendColor = 0
            Me.mdTrendHiLim = 100
            Me.mdTrendLoLim = 0.0#
            Me.mdABSLoLim = 0.0#
            Me.mdABSHiLim = 100#
            Me.mdDEVLoLim = 0.0#
            Me.mdDEVHiLim = 0.0#
            Me.mbABSEnable = False
            Me.mbABSAudible = False
            Me.mbDEVEnable = False
            Me.mbDEVAudible = False
            Me.mbPrime = False
            ' Clears the derivative window so the first slopes start from an all-zero history.
            For i = 0 To 9
                Me.mfYData(i) = 0.0!
            Next
        Catch ex As Exception
            MsgBox("Error: clsB310Loop.New. " & ex.ToString)
            If (Not (Logger Is Nothing)) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, ex.ToString & " " & ex.StackTrace)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Maps a loop index to a gas code from the mix mode, the count GetNumTMFCs returns and that
    ''' loop's input device. It returns -1 for non-analog loops, for device 3 and for any unlisted
    ''' combination. In mode 1, three TMFCs map device 6 to CO2, while four map device 7 instead.
    ''' iLoop must be a valid index into the controller's Loops.
    ''' </summary>
    Public Function GetMixLoopGas(ByVal iLoop As Integer) As Integer
        Dim ret As Integer
        Dim iDev As Integer
        Dim iTMFCs As Integer
        Dim iGasMixMode As Integer

        iTMFCs = GetNumTMFCs()
        iGasMixMode = moController.GasMixMode

        If moController.Loops(iLoop).LoopType <> LpType.LT_ANALOG Then
            ret = -1
        Else
            iDev = moController.Loops(iLoop).InputDevice
            ' Device 3 never maps to a gas, whatever the mode.
            If iDev = 3 Then
                ret = -1 'Aux inputs
            ElseIf iGasMixMode = 5 And iTMFCs > 1 Then
                If iDev = 4 Then
                    ret = Air
                ElseIf iDev = 5 Then
                    ret = Oxygen
                ElseIf iDev = 6 Then
                    ret = Nitrogen
                ElseIf iDev = 7 Then
                    ret = CarbonDioxide
                Else
                    ret = -1
                End If
            ElseIf iGasMixMode = 3 And iTMFCs = 2 Then
                If iDev = 4 Then
                    ret = Nitrogen
                ElseIf iDev = 5 Then
                    ret = Oxygen
                Else
                    ret = -1
                End If
            ElseIf iGasMixMode = 3 And iTMFCs > 2 Then
                If iDev = 5 Then
                    ret = Oxygen
                ElseIf iDev = 6 Then
                    ret = Nitrogen
                Else
                    ret = -1
                End If
            ElseIf iGasMixMode = 4 And iTMFCs > 1 Then
                If iDev = 4 Then
                    ret = Air
                ElseIf iDev = 5 Then
                    ret = Oxygen
                ElseIf iDev = 6 Then
                    ret = Nitrogen
                Else
                    ret = -1
                End If
            ElseIf iGasMixMode = 1 Then
                If iTMFCs = 3 Then
                    If iDev = 4 Then
                        ret = Air
                    ElseIf iDev = 5 Then
                        ret = Oxygen
                    ElseIf iDev = 6 Then
                        ret = CarbonDioxide
                    Else
                        ret = -1
                    End If
                ElseIf iTMFCs = 4 Then
                    If iDev = 4 Then
                        ret = Air
                    ElseIf iDev = 5 Then
                        ret = Oxygen
                    ElseIf iDev = 7 Then
                        ret = CarbonDioxide
                    Else
                        ret = -1
                    End If
                Else
                    ret = -1
                End If
            Else
                ret = -1
            End If
        End If
        Return ret
    End Function

#Region "Internal module methods"

    ''' <summary>
    ''' Writes the current value directly without taking the mutex; the SSPH branch of SetZero reads
    ''' it.
    ''' </summary>
    Friend Sub OverideCV(ByVal Value As Single)
        Me.mfCurrVal = Value
    End Sub

#End Region

#Region "IDisposable Members"

    Friend Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) below.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Drops the buffer and the controller link and closes the mutex. The null check keeps a second
    ''' call from closing the mutex again.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not (Logger Is Nothing) Then Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.INFO, clsQUAVOVEXEventLogger.LogTargets.FILE, "Disposing clsLoop")
        ' After this, members that take mMutex throw, since the mutex is closed and the reference is gone.
        Me.mfYData = Nothing
        Me.moController = Nothing
        If Not (Me.mMutex Is Nothing) Then
            Me.mMutex.Close()
            Me.mMutex = Nothing
        End If
    End Sub

#End Region

End Class
