' Holds one control loop's settings as plain properties. The constructor seeds them with defaults
' chosen by loop type and an optional device number, and LpCfgString renders them as Name=value
' text lines. The constructor first writes a shared block of defaults. A Select on the loop type
' then overwrites the input type, output types, display range, calibration values and, for some
' types, the hardware slots. Every property reads and writes its backing field directly with no
' checks, so anything assigned after construction replaces the default. Option Strict Off lets
' integer literals go into the enum-typed fields and lets numbers and enums be joined to strings
' with &.
Option Strict Off
Option Explicit On
Imports B310CTRL
Imports B310CTRL.clsB310Loop

Namespace RalmeVo
''' <summary>
''' Beyond the constructor's defaults and the text built by LpCfgString, instances only store
''' values, and nothing here checks that a low limit sits below its high limit.
''' </summary>
Public Class clsLoopConfig
  ''' <summary>
  ''' Filled from the constructor's Name argument and written under the Loopname key.
  ''' </summary>
  Private mLpName As String
  ''' <summary>
  ''' The constructor never assigns this, so it stays 0 until LoopNumber is set.
  ''' </summary>
  Private mLpNumber As Integer
  Private mSetpoint As Single
  Private mUnits As String
  ''' <summary>
  ''' Like mLpNumber, this is left at 0 by the constructor until DispNum is set.
  ''' </summary>
  Private mDispNum As Integer
  ''' <summary>
  ''' Enable-style settings here are Integers rather than Booleans, so LpCfgString writes them as
  ''' numbers, for example Active=0 after construction.
  ''' </summary>
  Private mActive As Integer
  Private mAuxOutAction As B310CTRL.clsB310Loop.Action
  ''' <summary>
  ''' In the device and module fields, -1 is the value the constructor keeps when it assigns no
  ''' hardware slot.
  ''' </summary>
  Private mAuxOutputDevice As Integer
  Private mAuxOutputModule As Integer
  Private mAuxOutType As B310CTRL.clsB310Loop.OutType
  Private mCalFlowRate As Double
  Private mCalSpanGain As Single
  Private mCascadeFrom As Integer
  ''' <summary>
  ''' Starts at -1, whereas ABSEnable, DEVEnable and Active start at 0, so the enable fields do not
  ''' share one starting value.
  ''' </summary>
  Private mCascadeEnable As Integer
  Private mCascadeGain As Single
  Private mCascadeLinear As Integer
  Private mCascadeLowLimit As Single
  Private mCascadeHighLimit As Single
  Private mCascadeOffset As Single
  Private mControlMode As B310CTRL.clsB310Loop.ContMode
  Private mDeadband As Single
  Private mDecimalPlaces As Integer
  Private mDisplayLowLimit As Single
  Private mDisplayHighLimit As Single
  Private mDGain As Single
  Private mIGain As Single
  Private mEnableCalibration As Integer
  Private mInputDevice As Integer
  Private mInputModule As Integer
  Private mInputOffset As Integer
  ''' <summary>
  ''' Every branch of the constructor's Select sets this from a plain integer (7, 4, 5 or 0), which
  ''' Option Strict Off allows for an enum-typed field.
  ''' </summary>
  Private mInputType As B310CTRL.clsB310Loop.InType
  ''' <summary>
  ''' Selects the constructor's default set. For LT_SERIAL it also makes LpCfgString write
  ''' msSerCfgFile under the LoopType key instead of this value.
  ''' </summary>
  Private mLoopType As B310CTRL.clsB310Loop.LpType
  ''' <summary>
  ''' The doubled m comes from the public property being named mAmp0To20 itself.
  ''' </summary>
  Private mmAmp0To20 As Integer
  ''' <summary>
  ''' In every constructor branch this ends up equal to SetpointHighLimit and DisplayHighLimit: 14
  ''' for pH and 100 for the other branches.
  ''' </summary>
  Private mNormConst As Single
  Private mOnModeScale As Single
  Private mOutputAction As B310CTRL.clsB310Loop.Action
  Private mOutputADevice As Integer
  Private mOutputBDevice As Integer
  Private mOutputModuleA As Integer
  Private mOutputModuleB As Integer
  Private mOutputMult As Single
  Private mOutputTypeA As B310CTRL.clsB310Loop.OutType
  Private mOutputTypeB As B310CTRL.clsB310Loop.OutType
  Private mOutPercent As Single
  Private mPGain As Single
  Private mPrimary1 As Integer
  Private mPumpAsgn As Integer
  Private mPumpMode As Integer
  ''' <summary>
  ''' Not assigned by the constructor, so it stays 0 until PWMPeriod is set.
  ''' </summary>
  Private mPWMPeriod As Integer
  Private mRawInput As Integer
  Private mSensitivity As Single
  Private mSetpointLowLimit As Single
  Private mSetpointHighLimit As Single
  Private mTotalFlowRate As Double
  Private mZeroStandard As Single
  Private mAgitBoostStart As Single
  Private mAgitBoostInc As Single
  Private mABSLow As Single
  Private mABSHigh As Single
  Private mABSEnable As Integer
  Private mABSAudible As Integer
  Private mDEVLow As Single
  Private mDEVHigh As Single
  Private mDEVEnable As Integer
  Private mDEVAudible As Integer
  ''' <summary>
  ''' Kept as a String, so the constructor stores the text "255", while TrendPosition holds the
  ''' number 255.
  ''' </summary>
  Private mShutDown As String
  Private mTrendPosition As Integer
  Private mTrendColor As Integer
  Private mTrendHigh As Single
  Private mTrendLow As Single
  Private mTrendSampleRate As Integer
  Private mFilterBand As Single
  Private mFilterGain As Single
  ''' <summary>
  ''' Read only by LpCfgString for serial loops. It is Nothing until SerialConfigFile is set, and
  ''' the &amp; there turns that into an empty value.
  ''' </summary>
  Private msSerCfgFile As String


  ' Loop name
  Public Property LpName() As String
    Get
      Return mLpName

    End Get

    Set(ByVal Value As String)
      mLpName = Value

    End Set

  End Property

  ' Loop number
  Public Property LoopNumber() As Integer
    Get
      Return mLpNumber

    End Get

    Set(ByVal Value As Integer)
      mLpNumber = Value

    End Set

  End Property

  ' Setpoint
  Public Property Setpoint() As Single
    Get
      Return mSetpoint

    End Get

    Set(ByVal Value As Single)
      ' Stored as given; nothing here clamps the setpoint to SetpointLowLimit or
      ' SetpointHighLimit.
      mSetpoint = Value

    End Set

  End Property

  ' Units
  Public Property Units() As String
    Get
      Return mUnits

    End Get

    Set(ByVal Value As String)
      mUnits = Value

    End Set

  End Property

  ' Display number
  Public Property DispNum() As Integer
    Get
      Return mDispNum

    End Get

    Set(ByVal Value As Integer)
      mDispNum = Value

    End Set

  End Property

  ' Active
  Public Property Active() As Integer
    Get
      Return mActive

    End Get

    Set(ByVal Value As Integer)
      mActive = Value

    End Set

  End Property

  ' Aux output action
  Public Property AuxOutAction() As clsB310Loop.Action
    Get
      Return mAuxOutAction

    End Get

    Set(ByVal Value As clsB310Loop.Action)
      mAuxOutAction = Value

    End Set

  End Property

  ' Auxbiliary output device
  Public Property AuxOutputDevice() As Integer
    Get
      Return mAuxOutputDevice

    End Get

    Set(ByVal Value As Integer)
      mAuxOutputDevice = Value

    End Set

  End Property

  '  Auxbiliary Output module
  Public Property AuxOutputModule() As Integer
    Get
      Return mAuxOutputModule

    End Get

    Set(ByVal Value As Integer)
      mAuxOutputModule = Value

    End Set

  End Property

  ' Aux output type
  Public Property AuxOutType() As clsB310Loop.OutType
    Get
      Return mAuxOutType

    End Get

    Set(ByVal Value As clsB310Loop.OutType)
      mAuxOutType = Value

    End Set

  End Property

  ' Calibration flow rate
  Public Property CalFlowRate() As Double
    Get
      Return mCalFlowRate

    End Get

    Set(ByVal Value As Double)
      mCalFlowRate = Value

    End Set

  End Property

  ' Get calibration span gain
  Public Property CalSpanGain() As Single
    Get
      Return mCalSpanGain

    End Get

    Set(ByVal Value As Single)
      mCalSpanGain = Value

    End Set

  End Property

  ' Cascade from
  Public Property CascadeFrom() As Integer
    Get
      Return mCascadeFrom

    End Get

    Set(ByVal Value As Integer)
      mCascadeFrom = Value

    End Set

  End Property

  ' Cascade enabe
  Public Property CascadeEnable() As Integer
    Get
      Return mCascadeEnable

    End Get

    Set(ByVal Value As Integer)
      mCascadeEnable = Value

    End Set

  End Property

  ' Cascade Gain
  Public Property CascadeGain() As Single
    Get
      Return mCascadeGain

    End Get

    Set(ByVal Value As Single)
      mCascadeGain = Value

    End Set

  End Property

  ' Cascade linear
  Public Property CascadeLinear() As Integer
    Get
      Return mCascadeLinear

    End Get

    Set(ByVal Value As Integer)
      mCascadeLinear = Value

    End Set

  End Property

  ' Cascade Low limit
  Public Property CascadeLowLimit() As Single
    Get
      Return mCascadeLowLimit

    End Get

    Set(ByVal Value As Single)
      mCascadeLowLimit = Value

    End Set

  End Property

  ' Cascade High limit
  Public Property CascadeHighLimit() As Single
    Get
      Return mCascadeHighLimit

    End Get

    Set(ByVal Value As Single)
      mCascadeHighLimit = Value

    End Set

  End Property

  ' Cascade offset
  Public Property CascadeOffset() As Single
    Get
      Return mCascadeOffset

    End Get

    Set(ByVal Value As Single)
      mCascadeOffset = Value

    End Set

  End Property


  ''' <summary>
  ''' The constructor sets this to 0 for every loop type, and LpCfgString writes it as its
  ''' underlying number.
  ''' </summary>
  Public Property ControlMode() As clsB310Loop.ContMode
    Get
      Return mControlMode

    End Get

    Set(ByVal Value As clsB310Loop.ContMode)
      mControlMode = Value

    End Set

  End Property

  ' Deadband
  Public Property Deadband() As Single
    Get
      Return mDeadband

    End Get

    Set(ByVal Value As Single)
      mDeadband = Value

    End Set

  End Property

  ''' <summary>
  ''' Every constructor branch sets this: 2 for pH and 1 for all other loop types.
  ''' </summary>
  Public Property DecimalPlaces() As Integer
    Get
      Return mDecimalPlaces

    End Get

    Set(ByVal Value As Integer)
      mDecimalPlaces = Value

    End Set

  End Property

  ' Get Get display low limit
  Public Property DisplayLowLimit() As Single
    Get
      Return mDisplayLowLimit

    End Get

    Set(ByVal Value As Single)
      mDisplayLowLimit = Value

    End Set

  End Property

  ' Get display High limit
  Public Property DisplayHighLimit() As Single
    Get
      Return mDisplayHighLimit

    End Get

    Set(ByVal Value As Single)
      mDisplayHighLimit = Value

    End Set

  End Property

  ' Integral gain
  Public Property IGain() As Single
    Get
      Return mIGain

    End Get

    Set(ByVal Value As Single)
      mIGain = Value

    End Set

  End Property

  'Filter Gain
  Public Property FilterGain() As Single
    Get
      Return mFilterGain

    End Get

    Set(ByVal Value As Single)
      mFilterGain = Value

    End Set

  End Property


  'Filter Band
  Public Property FilterBand() As Single
    Get
      Return mFilterBand

    End Get

    Set(ByVal Value As Single)
      mFilterBand = Value

    End Set

  End Property

  'DGain
  Public Property DGain() As Single
    Get
      Return mDGain

    End Get

    Set(ByVal Value As Single)
      mDGain = Value

    End Set

  End Property


  'EnableCalibration
  Public Property EnableCalibration() As Integer
    Get
      Return mEnableCalibration

    End Get

    Set(ByVal Value As Integer)
      mEnableCalibration = Value

    End Set

  End Property


  'InputDevice
  Public Property InputDevice() As Integer
    Get
      Return mInputDevice

    End Get

    Set(ByVal Value As Integer)
      mInputDevice = Value

    End Set

  End Property


  ' Iput module
  Public Property InputModule() As Integer
    Get
      Return mInputModule

    End Get

    Set(ByVal Value As Integer)
      mInputModule = Value

    End Set

  End Property


  ' Get input offset
  Public Property InputOffset() As Integer
    Get
      Return mInputOffset

    End Get

    Set(ByVal Value As Integer)
      mInputOffset = Value

    End Set

  End Property


  ' Get input type
  Public Property InputType() As clsB310Loop.InType
    Get
      Return mInputType

    End Get

    Set(ByVal Value As clsB310Loop.InType)
      mInputType = Value

    End Set

  End Property


  ' Get loop type
  Public Property LoopType() As clsB310Loop.LpType
    Get
      Return mLoopType

    End Get

    Set(ByVal Value As clsB310Loop.LpType)
      mLoopType = Value

    End Set

  End Property


  ' Get mAmp0To20
  Public Property mAmp0To20() As Integer
    Get
      ' The property keeps the m prefix in its public name, and LpCfgString writes it under the
      ' key mAmp0To20.
      Return mmAmp0To20

    End Get

    Set(ByVal Value As Integer)
      mmAmp0To20 = Value

    End Set

  End Property


  Public Property NormConst() As Single
    Get
      Return mNormConst

    End Get

    Set(ByVal Value As Single)
      mNormConst = Value

    End Set

  End Property

  ''' <summary>
  ''' Defaults to 20 for every loop type; no branch of the constructor changes it.
  ''' </summary>
  Public Property OnModeScale() As Single
    Get
      Return mOnModeScale

    End Get

    Set(ByVal Value As Single)
      mOnModeScale = Value

    End Set

  End Property


  Public Property OutputAction() As clsB310Loop.Action
    Get
      Return mOutputAction

    End Get

    Set(ByVal Value As clsB310Loop.Action)
      mOutputAction = Value

    End Set

  End Property

  ''' <summary>
  ''' Only the LT_AUXANALOG default assigns output A hardware. Output B's device and module stay -1
  ''' for every loop type unless set here.
  ''' </summary>
  Public Property OutputADevice() As Integer
    Get
      Return mOutputADevice

    End Get

    Set(ByVal Value As Integer)
      mOutputADevice = Value

    End Set

  End Property

  Public Property OutputBDevice() As Integer
    Get
      Return mOutputBDevice

    End Get

    Set(ByVal Value As Integer)
      mOutputBDevice = Value

    End Set

  End Property

  Public Property OutputModuleA() As Integer
    Get
      Return mOutputModuleA

    End Get

    Set(ByVal Value As Integer)
      mOutputModuleA = Value

    End Set

  End Property

  Public Property OutputModuleB() As Integer
    Get
      Return mOutputModuleB

    End Get

    Set(ByVal Value As Integer)
      mOutputModuleB = Value

    End Set

  End Property


  ''' <summary>
  ''' Starts at 100 for every loop type.
  ''' </summary>
  Public Property OutputMult() As Single
    Get
      Return mOutputMult

    End Get

    Set(ByVal Value As Single)
      mOutputMult = Value

    End Set

  End Property

  Public Property OutputTypeA() As clsB310Loop.OutType
    Get
      Return mOutputTypeA

    End Get

    Set(ByVal Value As clsB310Loop.OutType)
      mOutputTypeA = Value

    End Set

  End Property


  Public Property OutputTypeB() As clsB310Loop.OutType
    Get
      Return mOutputTypeB

    End Get

    Set(ByVal Value As clsB310Loop.OutType)
      mOutputTypeB = Value

    End Set

  End Property

  Public Property OutPercent() As Single
    Get
      Return mOutPercent

    End Get

    Set(ByVal Value As Single)
      mOutPercent = Value

    End Set

  End Property


  Public Property PGain() As Single
    Get
      Return mPGain

    End Get

    Set(ByVal Value As Single)
      mPGain = Value

    End Set

  End Property

  ''' <summary>
  ''' Starts at 1 for every loop type.
  ''' </summary>
  Public Property Primary1() As Integer
    Get
      Return mPrimary1

    End Get

    Set(ByVal Value As Integer)
      mPrimary1 = Value

    End Set

  End Property

  Public Property PumpAsgn() As Integer
    Get
      Return mPumpAsgn

    End Get

    Set(ByVal Value As Integer)
      mPumpAsgn = Value

    End Set

  End Property

  Public Property PumpMode() As Integer
    Get
      Return mPumpMode

    End Get

    Set(ByVal Value As Integer)
      mPumpMode = Value

    End Set

  End Property

  Public Property PWMPeriod() As Integer
    Get
      Return mPWMPeriod

    End Get

    Set(ByVal Value As Integer)
      mPWMPeriod = Value

    End Set

  End Property


  Public Property RawInput() As Integer
    Get
      Return mRawInput

    End Get

    Set(ByVal Value As Integer)
      mRawInput = Value

    End Set

  End Property

  'Sensitivity
  Public Property Sensitivity() As Single
    Get
      Return mSensitivity

    End Get

    Set(ByVal Value As Single)
      mSensitivity = Value

    End Set

  End Property


  ''' <summary>
  ''' The constructor always leaves the low limit at 0. The high limit is 14 for pH and 100 for
  ''' every other branch.
  ''' </summary>
  Public Property SetpointLowLimit() As Single
    Get
      Return mSetpointLowLimit

    End Get

    Set(ByVal Value As Single)
      mSetpointLowLimit = Value

    End Set

  End Property

  Public Property SetpointHighLimit() As Single
    Get
      Return mSetpointHighLimit

    End Get

    Set(ByVal Value As Single)
      mSetpointHighLimit = Value

    End Set

  End Property

  Public Property TotalFlowRate() As Double
    Get
      Return mTotalFlowRate

    End Get

    Set(ByVal Value As Double)
      mTotalFlowRate = Value

    End Set

  End Property

  'Zero standard
  Public Property ZeroStandard() As Single
    Get
      Return mZeroStandard

    End Get

    Set(ByVal Value As Single)
      mZeroStandard = Value

    End Set

  End Property

  Public Property AgitBoostStart() As Single
    Get
      Return mAgitBoostStart

    End Get

    Set(ByVal Value As Single)
      mAgitBoostStart = Value

    End Set

  End Property

  Public Property AgitBoostInc() As Single
    Get
      Return mAgitBoostInc

    End Get

    Set(ByVal Value As Single)
      mAgitBoostInc = Value

    End Set

  End Property

  Public Property ABSLow() As Single
    Get
      Return mABSLow

    End Get

    Set(ByVal Value As Single)
      mABSLow = Value

    End Set

  End Property

  Public Property ABSHigh() As Single
    Get
      Return mABSHigh

    End Get

    Set(ByVal Value As Single)
      mABSHigh = Value

    End Set

  End Property

  Public Property ABSEnable() As Integer
    Get
      Return mABSEnable

    End Get

    Set(ByVal Value As Integer)
      mABSEnable = Value

    End Set

  End Property

  Public Property ABSAudible() As Integer
    Get
      Return mABSAudible

    End Get

    Set(ByVal Value As Integer)
      mABSAudible = Value

    End Set

  End Property


  Public Property DEVLow() As Single
    Get
      Return mDEVLow

    End Get

    Set(ByVal Value As Single)
      mDEVLow = Value

    End Set

  End Property

  Public Property DEVHigh() As Single
    Get
      Return mDEVHigh

    End Get

    Set(ByVal Value As Single)
      mDEVHigh = Value

    End Set

  End Property

  Public Property DEVEnable() As Integer
    Get
      Return mDEVEnable

    End Get

    Set(ByVal Value As Integer)
      mDEVEnable = Value

    End Set

  End Property

  Public Property DEVAudible() As Integer
    Get
      Return mDEVAudible

    End Get

    Set(ByVal Value As Integer)
      mDEVAudible = Value

    End Set

  End Property

  ''' <summary>
  ''' Holds text, not a number, even though its default "255" is numeric.
  ''' </summary>
  Public Property ShutDown() As String
    Get
      Return mShutDown

    End Get

    Set(ByVal Value As String)
      mShutDown = Value

    End Set

  End Property

  Public Property TrendPosition() As Integer
    Get
      Return mTrendPosition

    End Get

    Set(ByVal Value As Integer)
      mTrendPosition = Value

    End Set

  End Property

  Public Property TrendColor() As Integer
    Get
      Return mTrendColor

    End Get

    Set(ByVal Value As Integer)
      mTrendColor = Value

    End Set

  End Property


  Public Property TrendHigh() As Single
    Get
      Return mTrendHigh

    End Get

    Set(ByVal Value As Single)
      mTrendHigh = Value

    End Set

  End Property


  Public Property TrendLow() As Single
    Get
      Return mTrendLow

    End Get

    Set(ByVal Value As Single)
      mTrendLow = Value

    End Set

  End Property

  ''' <summary>
  ''' Starts at 30 for every loop type.
  ''' </summary>
  Public Property TrendSampleRate() As Integer
    Get
      Return mTrendSampleRate

    End Get

    Set(ByVal Value As Integer)
      mTrendSampleRate = Value

    End Set

  End Property


  ''' <summary>
  ''' Builds a configuration in two stages: shared defaults first, then loop-type-specific values.
  ''' The loop type and device number are optional, both defaulting to -1. A loop type that matches
  ''' none of the three named cases falls into Case Else. A device number of -1 leaves the
  ''' LT_AUXANALOG slots at -1 and selects module 6 for pH and DO.
  ''' </summary>
  Public Sub New(ByVal Name As String, Optional ByVal LpType As clsB310Loop.LpType = -1, Optional ByVal DevNum As Integer = -1)
    ' Constructor
    ' Save loop type
    mLpName = Name
    ' Stored before the defaults because the Select at the end branches on this field.
    mLoopType = LpType

    ' Clear other variables.  For assurance in case they are not written in the configuration file
    mControlMode = 0
    ' This block runs for every loop type. Branches below overwrite some of these values, such as
    ' OutputTypeA and the input device and module, so a value set here is not always the final
    ' one.
    mSetpoint = 0
    mActive = 0
    mAuxOutType = 0    ' ET_Unassigned = 0
    mAuxOutAction = 0    ' Forward_null = 0
    ' The -1 values here mark hardware slots as unassigned. LT_AUXANALOG replaces them only when
    ' DevNum is zero or more, and the pH and DO branches replace only the input slots.
    mAuxOutputDevice = -1
    mAuxOutputModule = -1
    mCalFlowRate = 0
    ' The cascade defaults start at source -1, enable -1, gain 1, linear 1, limits 0 to 100 and
    ' offset 0.
    mCascadeFrom = -1
    mCascadeEnable = -1
    mCascadeGain = 1
    mCascadeLinear = 1
    mCascadeLowLimit = 0
    mCascadeHighLimit = 100
    mCascadeOffset = 0
    mDeadband = 0
    mDGain = 0
    mIGain = 0
    mFilterBand = 0
    ' Filter gain starts at 1 and filter band at 0 for every loop type.
    mFilterGain = 1
    mInputDevice = -1
    mInputModule = -1
    mmAmp0To20 = 0
    mOnModeScale = 20
    mOutputAction = 0    ' Forward_null = 0
    mOutputADevice = -1
    mOutputBDevice = -1
    mOutputModuleA = -1
    mOutputModuleB = -1
    mOutputMult = 100
    mOutputTypeA = 0   ' ET_Unassigned = 0
    mOutputTypeB = 0   ' ET_Unassigned = 0
    mOutPercent = 0
    mPGain = 0
    mPrimary1 = 1
    mPumpAsgn = 0
    mPumpMode = 0
    mRawInput = 0
    mSensitivity = 50
    mTotalFlowRate = 0
    mAgitBoostStart = 0
    mAgitBoostInc = 0
    mABSLow = 0
    mABSHigh = 100
    mABSEnable = 0
    mABSAudible = 0
    ' Both deviation bounds start at 5, while the absolute bounds start at 0 and 100.
    mDEVLow = 5
    mDEVHigh = 5
    mDEVEnable = 0
    mDEVAudible = 0
    ' A String is assigned here because mShutDown is declared as String; TrendPosition below takes
    ' the numeric 255.
    mShutDown = "255"
    mTrendPosition = 255
    mTrendColor = 141  ' OleColor
    mTrendHigh = 100
    mTrendLow = 0
    mTrendSampleRate = 30

    ' Set up the default values for certain types of loops.
    ' (Note: The values are hard coded rather than read from the enumeration types.)
    Select Case mLoopType
      ' The only branch that assigns output A hardware and a nonzero OutputTypeA (3). The input
      ' and output A share one device and module chosen from DevNum.
      Case LpType.LT_AUXANALOG        '  LT_PseudoPH = 11,
        ' Input and output types
        mInputType = 7
        mOutputTypeA = 3
        mOutputTypeB = 0

        ' Dispay info
        mUnits = "None"
        mDecimalPlaces = 1
        mDisplayLowLimit = 0
        mDisplayHighLimit = 100
        mEnableCalibration = 1

        ' Set the default hardware configuration
        If DevNum >= 0 Then
          ' Device numbers above 7 map onto module 7, offset by 8. For example, DevNum 10 gives
          ' device 2 on module 7, and DevNum 15 gives device 7.
          If DevNum > 7 Then
            mInputDevice = DevNum - 8
            mInputModule = 7

            mOutputADevice = DevNum - 8
            mOutputModuleA = 7
          Else
            ' Device numbers 0 to 7 are used directly on module 5. For example, DevNum 3 gives
            ' device 3 on module 5.
            mInputDevice = DevNum
            mInputModule = 5

            mOutputADevice = DevNum
            mOutputModuleA = 5
          End If
        End If

        ' Miscellaneous configurations
        mInputOffset = 0
        mNormConst = 100
        mSetpointLowLimit = 0
        mSetpointHighLimit = 100
        mZeroStandard = 0
        mCalSpanGain = 0.0015259 'Calibration span gain defaults to 1/655.35

      ' The input device is fixed at 0 here; only the input module depends on DevNum, and output
      ' types stay 0.
      Case LpType.LT_PH              '  LT_Ph = 3,
        ' Input and output types
        mInputType = 4
        mOutputTypeA = 0
        mOutputTypeB = 0

        ' Dispay info
        mUnits = "pH"
        mDecimalPlaces = 2
        mDisplayLowLimit = 0
        mDisplayHighLimit = 14
        mEnableCalibration = 1         ' Enable calibration for pH loop = TRUE

        ' Set the default hardware configuration
        mInputDevice = 0									' AN/DI    0
        ' Only DevNum exactly 0 selects module 1. Every other value, including the default -1 and
        ' any positive number, selects module 6.
        If DevNum = 0 Then
          mInputModule = 1                '                    1   (basewater)
        Else
          mInputModule = 6                '     1,2,3,4,6,7,    6
        End If

        ' Miscellaneous configurations
        mInputOffset = 5200         ' pH offset
        mNormConst = 14             ' Input Zero Range
        mSetpointLowLimit = 0
        mSetpointHighLimit = 14
        mZeroStandard = 7
        mCalSpanGain = -0.00175 'Calibration span gain defaults to -14/8000

      ' Mirrors the pH branch except that the input device is fixed at 1, with a DO-specific
      ' offset, span gain and 0 to 100 range.
      Case LpType.LT_DO         '  LT_DO = 4
        ' Input and output types
        mInputType = 5
        mOutputTypeA = 0
        mOutputTypeB = 0

        ' Dispay info
        mUnits = "%DO"
        mDecimalPlaces = 1
        mDisplayLowLimit = 0
        mDisplayHighLimit = 100
        mEnableCalibration = 1

        ' Set the default hardware configuration
        mInputDevice = 1                        ' AN/DI    1
        ' Same rule as the pH branch: 0 selects module 1, and anything else, including the default
        ' -1, selects module 6.
        If DevNum = 0 Then
          mInputModule = 1                '                    1   (basewater)
        Else
          mInputModule = 6                '     1,2,3,4,6,7,   6
        End If

        ' Miscellaneous configurations
        mInputOffset = 900
        mNormConst = 100                     ' Input Zero Range
        mSetpointLowLimit = 0
        mSetpointHighLimit = 100
        mZeroStandard = 0
        mCalSpanGain = 0.025 'Calibration span gain defaults to 100/4000

      ' Covers every loop type other than the three above. Input and output slots keep -1 from the
      ' defaults, and the input type is 0.
      Case Else
        ' Input and output types
        mInputType = 0
        mOutputTypeA = 0
        mOutputTypeB = 0

        ' Dispay info
        mUnits = "None"
        mDecimalPlaces = 1
        mDisplayLowLimit = 0
        mDisplayHighLimit = 100
        ' This is the only branch that starts with calibration turned off; the other three set
        ' EnableCalibration to 1.
        mEnableCalibration = 0

        ' Miscellaneous configurations
        mInputOffset = 0
        mNormConst = 100
        mSetpointLowLimit = 0
        mSetpointHighLimit = 100
        mZeroStandard = 0
        ' Span gain 0.01 here equals 1/100, matching the 0 to 100 setpoint and display range this
        ' branch sets.
        mCalSpanGain = 0.01


    End Select


  End Sub

  ''' <summary>
  ''' Consulted only by LpCfgString, and only when the loop type is LT_SERIAL.
  ''' </summary>
  Public Property SerialConfigFile() As String
    Get
      Return msSerCfgFile
    End Get
    Set(ByVal Value As String)
      msSerCfgFile = Value
    End Set
  End Property


  ''' <summary>
  ''' Returns every field as one "Key=value" line, each ending in CR LF, including the last. Fields
  ''' are read directly rather than through the properties. Enum fields are written as their
  ''' underlying numbers, and Single and Double values are formatted by VB's string conversion,
  ''' which follows the current culture's number format.
  ''' </summary>
  Public Function LpCfgString() As String
    ' Starts empty and grows by one line per field through repeated & concatenation.
    Dim LoopString As String = ""

    ' A name of Nothing becomes an empty value, giving the line "Loopname=".
    LoopString = LoopString & "Loopname=" & mLpName & vbCrLf
    LoopString = LoopString & "Loopnumber=" & mLpNumber & vbCrLf
    ' A Single such as 7.5 is written through VB's string conversion, so the decimal separator
    ' follows the current culture.
    LoopString = LoopString & "Setpoint=" & mSetpoint & vbCrLf
    LoopString = LoopString & "Units=" & mUnits & vbCrLf
    LoopString = LoopString & "Dispnum=" & mDispNum & vbCrLf
    LoopString = LoopString & "Active=" & mActive & vbCrLf
    ' The & operator converts the enum to its numeric value, so a default action writes
    ' "AuxOutAction=0".
    LoopString = LoopString & "AuxOutAction=" & mAuxOutAction & vbCrLf
    LoopString = LoopString & "AuxOutputDevice=" & mAuxOutputDevice & vbCrLf
    LoopString = LoopString & "AuxOutputModule=" & mAuxOutputModule & vbCrLf
    LoopString = LoopString & "AuxOutType=" & mAuxOutType & vbCrLf
    LoopString = LoopString & "CalFlowRate=" & mCalFlowRate & vbCrLf
    LoopString = LoopString & "CalSpanGain=" & mCalSpanGain & vbCrLf
    LoopString = LoopString & "CascadeFrom=" & mCascadeFrom & vbCrLf
    LoopString = LoopString & "CascadeEnable=" & mCascadeEnable & vbCrLf
    LoopString = LoopString & "CascadeGain=" & mCascadeGain & vbCrLf
    LoopString = LoopString & "CascadeLinear=" & mCascadeLinear & vbCrLf
    LoopString = LoopString & "Dispnum=" & mDispNum & vbCrLf
    LoopString = LoopString & "CascadeLowLimit=" & mCascadeLowLimit & vbCrLf
    LoopString = LoopString & "CascadeHighLimit=" & mCascadeHighLimit & vbCrLf
    LoopString = LoopString & "CascadeOffset=" & mCascadeOffset & vbCrLf
    LoopString = LoopString & "ControlMode=" & mControlMode & vbCrLf
    LoopString = LoopString & "Deadband=" & mDeadband & vbCrLf
    LoopString = LoopString & "DecimalPlaces=" & mDecimalPlaces & vbCrLf
    LoopString = LoopString & "DisplayLowLimit=" & mDisplayLowLimit & vbCrLf
    LoopString = LoopString & "DisplayHighLimit=" & mDisplayHighLimit & vbCrLf
    LoopString = LoopString & "DGain=" & mDGain & vbCrLf
    LoopString = LoopString & "IGain=" & mIGain & vbCrLf
    LoopString = LoopString & "EnableCalibration=" & mEnableCalibration & vbCrLf
    LoopString = LoopString & "FilterBand=" & mFilterBand & vbCrLf
    LoopString = LoopString & "FilterGain=" & mFilterGain & vbCrLf
    LoopString = LoopString & "InputDevice=" & mInputDevice & vbCrLf
    LoopString = LoopString & "InputModule=" & mInputModule & vbCrLf
    LoopString = LoopString & "InputOffset=" & mInputOffset & vbCrLf
    LoopString = LoopString & "InputType=" & mInputType & vbCrLf
    ' For serial loops the LoopType key carries the serial configuration file name instead of a
    ' number. If SerialConfigFile was never set, the line reads "LoopType=" with nothing after it.
    If mLoopType = clsB310Loop.LpType.LT_SERIAL Then
      LoopString = LoopString & "LoopType=" & msSerCfgFile & vbCrLf
    Else
      ' Every other loop type writes its numeric enum value under the same LoopType key.
      LoopString = LoopString & "LoopType=" & mLoopType & vbCrLf
    End If
    ' The key uses the property's own name, mAmp0To20, not the doubled-m field name.
    LoopString = LoopString & "mAmp0To20=" & mmAmp0To20 & vbCrLf
    LoopString = LoopString & "NormConst=" & mNormConst & vbCrLf
    LoopString = LoopString & "OnModeScale=" & mOnModeScale & vbCrLf
    LoopString = LoopString & "OutputAction=" & mOutputAction & vbCrLf
    LoopString = LoopString & "OutputADevice=" & mOutputADevice & vbCrLf
    LoopString = LoopString & "OutputBDevice=" & mOutputBDevice & vbCrLf
    LoopString = LoopString & "OutputModuleA=" & mOutputModuleA & vbCrLf
    LoopString = LoopString & "OutputModuleB=" & mOutputModuleB & vbCrLf
    LoopString = LoopString & "OutputMult=" & mOutputMult & vbCrLf
    LoopString = LoopString & "OutputTypeA=" & mOutputTypeA & vbCrLf
    LoopString = LoopString & "OutputTypeB=" & mOutputTypeB & vbCrLf
    LoopString = LoopString & "OutPercent=" & mOutPercent & vbCrLf
    LoopString = LoopString & "PGain=" & mPGain & vbCrLf
    LoopString = LoopString & "Primary1=" & mPrimary1 & vbCrLf
    LoopString = LoopString & "PumpAsgn=" & mPumpAsgn & vbCrLf
    LoopString = LoopString & "PumpMode=" & mPumpMode & vbCrLf
    LoopString = LoopString & "PWMPeriod=" & mPWMPeriod & vbCrLf
    LoopString = LoopString & "RawInput=" & mRawInput & vbCrLf
    LoopString = LoopString & "Sensitivity=" & mSensitivity & vbCrLf
    LoopString = LoopString & "SetpointLowLimit=" & mSetpointLowLimit & vbCrLf
    LoopString = LoopString & "SetpointHighLimit=" & mSetpointHighLimit & vbCrLf
    LoopString = LoopString & "TotalFlowRate=" & mTotalFlowRate & vbCrLf
    LoopString = LoopString & "ZeroStandard=" & mZeroStandard & vbCrLf
    LoopString = LoopString & "AgitBoostStart=" & mAgitBoostStart & vbCrLf
    LoopString = LoopString & "AgitBoostInc=" & mAgitBoostInc & vbCrLf
    LoopString = LoopString & "ABSLow=" & mABSLow & vbCrLf
    LoopString = LoopString & "ABSHigh=" & mABSHigh & vbCrLf
    LoopString = LoopString & "ABSEnable=" & mABSEnable & vbCrLf
    LoopString = LoopString & "ABSAudible=" & mABSAudible & vbCrLf
    LoopString = LoopString & "DEVLow=" & mDEVLow & vbCrLf
    LoopString = LoopString & "DEVHigh=" & mDEVHigh & vbCrLf
    LoopString = LoopString & "DEVEnable=" & mDEVEnable & vbCrLf
    LoopString = LoopString & "DEVAudible=" & mDEVAudible & vbCrLf
    ' Written as text; after construction this gives "ShutDown=255".
    LoopString = LoopString & "ShutDown=" & mShutDown & vbCrLf
    LoopString = LoopString & "TrendPosition=" & mTrendPosition & vbCrLf
    LoopString = LoopString & "TrendColor=" & mTrendColor & vbCrLf
    LoopString = LoopString & "TrendHigh=" & mTrendHigh & vbCrLf
    LoopString = LoopString & "TrendLow=" & mTrendLow & vbCrLf
    LoopString = LoopString & "TrendSampleRate=" & mTrendSampleRate & vbCrLf

    ' The returned text ends with the CR LF after TrendSampleRate, so appending more lines needs
    ' no extra separator.
    Return LoopString

  End Function

End Class
End Namespace
