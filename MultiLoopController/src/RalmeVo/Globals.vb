' Holds the process-wide state and code constants shared by the forms and controller classes: OPC
' connection and provider objects, the TCP remoting channel, per-unit controller and control-bus
' arrays, a unit-by-loop grid of loop objects, alarm and shutdown tables, unit configuration
' records and common fonts. Because this is a Module, every member is implicitly Shared and
' reachable without qualification, so any form can read or overwrite any field, and nothing here
' locks or checks ownership. Field initializers, including the font objects, run once when the
' module is first touched. Most unit-by-loop tables are declared (7, 31), giving unit indexes 0–7
' and loop indexes 0–31.
Option Explicit On
Option Strict Off

Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.IO
Imports System.Math
Imports RemoteOPCProvider
Imports RemoteOPCProvider.clsOPCConnection
Imports RemoteOPCProvider.clsOPCProvider
Imports System.Runtime.Remoting.Channels.Tcp
Imports B310CTRL
Imports B310CTRL.clsQUAVOVEXEventLogger

Namespace RalmeVo
Module Globals
    ''' <summary>
    ''' The product is computed in Integer arithmetic as 345600 and then widened to Long.
    ''' </summary>
    Public giTotalMemoryLocation As Long = 4 * 24 * 60 * 60
    Public giSampleTime As Integer = 5
    ''' <summary>
    ''' With Option Strict Off the string is implicitly converted to a Date when the module
    ''' initializes, using the current culture's parsing rules.
    ''' </summary>
    Public dLastTotalUpdate As Date = "Jan 1, 2000"

    ''' <summary>
    ''' These start as Nothing, so they must be assigned before any member is used.
    ''' </summary>
    Public OPCConn As clsOPCConnection
    Public OPCSvr As clsOPCProvider

    Public Channel As TcpChannel

    Public Registered As Boolean = False

    ''' <summary>
    ''' Declared with upper bound 7, so each array holds eight slots, indexes 0–7, all Nothing until
    ''' assigned; the tab drawing in frmMain checks for Nothing before reading Active.
    ''' </summary>
    Public objControlBus(7) As clsB310ControlBus
    Public objController(7) As clsB310Controller
    ''' <summary>
    ''' Eight units by 32 loops, 256 slots in all, each Nothing until filled; 32 is the same count
    ''' as TRACES_PER_UNIT.
    ''' </summary>
    Public goLoops(7, 31) As clsB310Loop
    Public DevIF As clsGenericOPCInterface = Nothing
    Public MainForm As frmMain

    Public CurrentScreen As Integer = -1
    '=======================================
    'Globals for B.01 addition of "Synoptic" menu option

    Public SynopticOn As Boolean = False
    
    ' Added this flag to disallow cell processing while loading the def file
    ' Added this flag to prevent Data Form from being unloaded
    Public LoadingDefFlag As Boolean = False
    '=======================================
    Public AppPath As String
    Public EvLogger As clsQUAVOVEXEventLogger
    Public gsDefFile As String

    Public gAlm5Sec As Integer = 0
    ''' <summary>
    ''' Eight units by four flags, all False until set.
    ''' </summary>
    Public ModuleStatus(7, 3) As Boolean
    Public UserLoops(31) As clsLoopConfig
    Public UserLpCount As Integer '# of loops, included on screen
    Public MaintModeTimer As Integer = 0 '5 min. = 600, 10 min = 1200
    Public LogOffTimer As Integer = 0 '(see Frmmain.tmrmain)
    Public gLogOffTime As Integer = 300
    Public ScadaPortActive As Boolean = False
    Public ScadaTimeout As Integer = 60
    ''' <summary>
    ''' PL_ADMIN is declared on the next line, but constants are resolved at compile time, so the
    ''' forward reference is valid and the session starts at level 0.
    ''' </summary>
    Public CurrentPrivilegeLevel As Integer = PL_ADMIN
    ''' <summary>
    ''' Values rise from PL_ADMIN 0 to PL_NONE 100, so comparisons such as &lt; or &gt;= rank levels
    ''' by these numbers.
    ''' </summary>
    Public Const PL_ADMIN As Integer = 0
    Public Const PL_SUPV As Integer = 10
    Public Const PL_OPER As Integer = 20
    Public Const PL_NONE As Integer = 100

    Public READDRIVE As String
    Public WRITEDRIVE As String

    ''' <summary>
    ''' The names end in a backslash so a file name can be appended by plain concatenation, e.g.
    ''' ACTIVEDIR &amp; "run.cfg" gives Active\run.cfg.
    ''' </summary>
    Public Const ACTIVEDIR As String = "Active\"
    Public Const NBSDIR As String = ""
    Public Const LOCKDIR As String = "Locked\"

    Public Const AlmDelay = 2

    ''' <summary>
    ''' Four alarm file names and below them four history file names, numbered 00–03; gAlmActive
    ''' likewise has four unit rows, 0–3.
    ''' </summary>
    Public gsAlmFile00 As String
    Public gsAlmFile01 As String
    Public gsAlmFile02 As String
    Public gsAlmFile03 As String
    Public gsAlmHisFile00 As String
    Public gsAlmHisFile01 As String
    Public gsAlmHisFile02 As String
    Public gsAlmHisFile03 As String
    ''' <summary>
    ''' Language names are compared as text, and without an Option Compare statement the comparison
    ''' is binary, so case must match exactly.
    ''' </summary>
    Public Const ENGLISH As String = "English"
    Public Const FRENCH As String = "French"
    Public Const GERMAN As String = "German"
    Public Const SPANISH As String = "Spanish"

    Public Const TRACES_PER_UNIT As Integer = 32
    ''' <summary>
    ''' No controller has a module in this slot, so probe sensitivities are only stored.
    ''' </summary>
    Public Const TEMP_HDW As Integer = 8

    Public Enum HardwareType
        QUAVOVEX310 = 0
    End Enum

    Public Enum enUnitType
        B467 = 3
        B468 = 4
    End Enum

    Public Enum HdwModuleTypes
        AnalogOut = 5
    End Enum

    ''' <summary>
    ''' Members carry explicit non-zero values, so a ModTypes variable left at its default holds 0,
    ''' which has no name here; converting any other unlisted integer also succeeds without error.
    ''' </summary>
    Public Enum ModTypes
        B474 = 8
        B485 = 9
        B469 = 10
        B469_2 = 11
    End Enum

    Public Class AlmConstants
        ''' <summary>
        ''' 16 and above is an alarm; acknowledging it raises the state to 48.
        ''' </summary>
        Public Enum AlarmStates
            chAlarm = 16
        End Enum
    End Class

    Public Const AFS As String = "AFS"
    Public Const MODBUS As String = "Modbus"
    Public Const CELL As String = "Cell Culture"
    Public Const FERM As String = "Fermentation"
    Public Const ICELL As Integer = 0
    Public Const IFERM As Integer = 1

    ''' <summary>
    ''' IT_ codes run consecutively 0–8, so an Integer field left at its default 0 reads as IT_NONE.
    ''' </summary>
    Public Const IT_NONE As Integer = 0
    Public Const IT_RTD As Integer = 1
    Public Const IT_TACH As Integer = 2
    Public Const IT_COND As Integer = 3
    Public Const IT_PH As Integer = 4
    Public Const IT_DO As Integer = 5
    Public Const IT_DIGITAL As Integer = 6
    Public Const IT_ANALOG As Integer = 7
    Public Const IT_SERIAL As Integer = 8

    Public Const AC_DIRECT As Integer = 0
    Public Const AC_W_ENABLE As Integer = 1
    Public Const AC_REVERSE As Integer = 2
    Public Const AC_CENTER_OFF As Integer = 3
    Public Const AC_2CH_DIRECT As Integer = 4
    Public Const AC_2CH_COMP As Integer = 5
    Public Const AC_2CH_OVERLP As Integer = 6

    ''' <summary>
    ''' LT_NONE is -1, unlike IT_NONE and OT_NONE, so a loop-type field left at its default 0 reads
    ''' as LT_TEMP, not LT_NONE.
    ''' </summary>
    Public Const LT_NONE As Integer = -1
    Public Const LT_TEMP As Integer = 0
    Public Const LT_AGIT As Integer = 1
    Public Const LT_FS_PUMP As Integer = 2
    Public Const LT_PH As Integer = 3
    Public Const LT_DO As Integer = 4
    Public Const LT_GAS As Integer = 5
    Public Const LT_ANALOG As Integer = 6
    Public Const LT_SERIAL As Integer = 7
    Public Const LT_LEVEL As Integer = 8
    Public Const LT_FOAM As Integer = 9

    Public Const OT_NONE As Integer = 0
    Public Const OT_FPWM As Integer = 1
    Public Const OT_SPWM As Integer = 2
    Public Const OT_ANALOG_V As Integer = 3
    Public Const OT_ANALOG_I As Integer = 4
    Public Const OT_ACPHASE As Integer = 5

    ''' <summary>
    ''' CM_ codes run consecutively 0–16, so a default 0 reads as CM_OFF.
    ''' </summary>
    Public Const CM_OFF As Integer = 0
    Public Const CM_AUTO As Integer = 1
    Public Const CM_MANUAL As Integer = 2
    Public Const CM_FOAM As Integer = 3
    Public Const CM_WET_ON As Integer = 4
    Public Const CM_WET_OFF As Integer = 5
    Public Const CM_O2_ENRH As Integer = 6
    Public Const CM_4GAS As Integer = 7
    Public Const CM_SPARGE As Integer = 8
    Public Const CM_NOA As Integer = 9
    Public Const CM_COA As Integer = 10
    Public Const CM_ON As Integer = 11
    Public Const CM_LVL2_DRY As Integer = 12 ' HIM level control for fermentation 
    Public Const CM_LVL3_WET As Integer = 13 ' HIM level control for fermentation 
    Public Const CM_NH3OA As Integer = 14
    Public Const CM_MIX As Integer = 15
    Public Const CM_O2N2 As Integer = 16

    ''' <summary>
    ''' These are bit flags meant to be combined with Or, e.g. SND_ASYNC Or SND_LOOP gives &amp;H9;
    ''' SND_SYNC is zero, so it adds no bit and is what remains when no other flag is set.
    ''' </summary>
    Public Const SND_SYNC As Integer = &H0 '  play synchronously (default)
    Public Const SND_ASYNC As Integer = &H1 '  play asynchronously
    Public Const SND_FILENAME As Integer = &H20000 '  name is a file name
    Public Const SND_RESOURCE As Integer = &H40004 '  name is a resource name or atom
    Public Const SND_LOOP As Integer = &H8 '  loop the sound until next sndPlaySound
    Public MainIni As typMain
    Public RM As clsResMgr

    Public Structure typMain
        Public Language As String
        Public SampleTime As String
        Public SCADAMode As Integer
        Public SCADACommPort As Integer
        Public SCADATCPPort As Integer
        Public PHDO1 As String
        Public PHDO2 As String
    End Structure

    ''' <summary>
    ''' The enable and audible flags are Integer here but Boolean in AlarmValues; under Option
    ''' Strict Off, assigning True stores -1, and any non-zero value converts back to True.
    ''' </summary>
    Public Structure structAlarm
        Public Lp As Integer
        Public Active As Integer
        Public ABSHigh As Double
        Public ABSLow As Double
        Public ABSEnable As Integer
        Public ABSAudible As Integer
        Public DEVHigh As Double
        Public DEVLow As Double
        Public DEVEnable As Integer
        Public DEVAudible As Integer
    End Structure

    ''' <summary>
    ''' Six by 21 elements, 126 in all; because structAlarm is a structure, every element already
    ''' exists with zeroed fields and needs no Nothing check.
    ''' </summary>
    Public aryAlarms(5, 20) As structAlarm

    '- These definitions were only used in frmAlmConfig
    Public Structure AlarmValues
        Public Lpnum As Integer
        Public ABSHigh As Double
        Public ABSLow As Double
        Public ABSEnabled As Boolean
        Public ABSAudible As Boolean
        Public DEVHigh As Double
        Public DEVLow As Double
        Public DEVEnabled As Boolean
        Public DEVAudible As Boolean
    End Structure

    ''' <summary>
    ''' Both times are held as String, not Date, so sorting on them follows text order rather than
    ''' time order.
    ''' </summary>
    Public Structure AlarmStruct
        Public idx As Integer
        Public Lpnum As Integer
        Public LpName As String
        Public TimeOfAlarm As String
        Public TimeOfAck As String
        Public Status As Integer
        Public Description As String
    End Structure

    Public Structure AlarmStatus
        Public Lpnum As Integer
        Public ABSHigh As Boolean
        Public ABSLow As Boolean
        Public DEVHigh As Boolean
        Public DEVLow As Boolean
        Public ABHiState As Integer
        Public ABLoState As Integer
        Public DvHiState As Integer
        Public DvLoState As Integer
        Public RePostCount As Integer
        Public UnAckAlarm As Boolean
        Public AudAlarm As Boolean
        Public CommFail As Boolean
        Public CommState As Integer

    End Structure

    Public AnalogIOInstalled As Boolean
    Public AuxAnalogIOInstalled As Boolean
    Public pHDOInstalled As Boolean
    Public AuxpHDOInstalled As Boolean

    Public gsMainDir As String = ""
    ''' <summary>
    ''' Starts at 255, above UnitIni's highest index of 7, so it must be range-checked before it is
    ''' used as a unit index.
    ''' </summary>
    Public bNewCfgUnit As Integer = 255
    ''' <summary>
    ''' The three TMFC array fields are references that stay Nothing until sized with ReDim, and
    ''' copying a TypUnit copies the references, so the copy and the original share the same array
    ''' contents.
    ''' </summary>
    Public Structure TypUnit
        Public ControlMode As String
        Public RecipeFile As String
        Public UnitName As String
        Public UnitType As Integer
        Public AuxpHMode As Integer
        Public VesselSize As Integer
        Public GasMixMode As Integer
        Public AFSAddress As Integer
        Public ModbusAddress As Integer
        Public NumTMFCs As Integer
        Public TMFCRange As Single
        Public AuxPhModule As Integer
        Public LastLoopNumber As Integer
        Public MixFlow As Single '   analog MF's
        Public OvlyMix As Integer
        Public OvlyTMFC As Integer
        Public TMFCOffset() As Integer '   5 digit TMFC's
        Public TMFCZeroStd() As Single
        Public TMFCCalGain() As Single
        Public GasMixCycleTime As Integer
        Public GasMixOffTime As Integer
        Public SSpHPort As Integer
        Public SSDOPort As Integer
        Public OITLocked As Integer
        Public CoolingMode As Integer
        Public FermOverlay As Integer
        Public MagneticDrive As Integer
        Public ExhaustCondenser As Integer
        Public PressureCtrl As Boolean
        Public CfgFileRev As String ' rev letter / date
    End Structure
    ''' <summary>
    ''' Because the elements are structures, UnitIni(i).Field = x updates the stored element
    ''' directly, while a change made to a local copy does not reach the array, apart from the
    ''' shared array fields.
    ''' </summary>
    Public UnitIni(7) As TypUnit


    ''' <summary>
    ''' Declared for units 0–3 and loops 0–31, unlike the 0–7 unit dimension of the tables below.
    ''' </summary>
    Public gAlmActive(3, 31) As AlarmStatus
    Public gLoopFormat(7, 31) As Integer
    Public gAlmShut(7, 31) As String
    Public gAlmResumeMode(7, 31) As Integer
    Public gIsShutDown(7, 31) As Boolean
    ''' <summary>
    ''' Eight by 32 by 32 gives 8192 Booleans, all False at start.
    ''' </summary>
    Public gShutMask(7, 31, 31) As Boolean

    Public bHasHdw As Boolean = False

    Public iNumberButtons As Integer = 8
    Public sCurrentDirectory As String = "C:\NBSCTL"

    Public UnitNumber As Integer = 0
    Public LoopNumber As Integer = 0
    Public giFormUp As Integer = 255
    ''' <summary>
    ''' Sizes are in pixels because of GraphicsUnit.Pixel. Each font is one shared instance for the
    ''' whole process, so a form that assigns one to a control must not dispose it.
    ''' </summary>
    Public sItlFont As New Font("Arial", 14, FontStyle.Italic, GraphicsUnit.Pixel)
    Public sUdlFont As New Font("Arial", 16, FontStyle.Bold Or FontStyle.Underline, GraphicsUnit.Pixel)
    Public sFont As New System.Drawing.Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Pixel)
    Public stbFont As New System.Drawing.Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)
    Public s16Font As New System.Drawing.Font("Arial", 16, FontStyle.Bold, GraphicsUnit.Pixel)
    Public s20Font As New System.Drawing.Font("Arial", 20, FontStyle.Bold, GraphicsUnit.Pixel)
    Public sNumInFont As New System.Drawing.Font("Arial", 24, FontStyle.Bold, GraphicsUnit.Pixel)
    Public sNumInUdlFont As New System.Drawing.Font("Arial", 24, FontStyle.Bold Or FontStyle.Underline, GraphicsUnit.Pixel)


End Module
End Namespace
