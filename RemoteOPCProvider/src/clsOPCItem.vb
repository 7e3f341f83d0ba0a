''' <summary>
''' Represents one named point whose value and quality are read live from a device interface through
''' its handle on each access. Set points are passed to the same interface only when the access
''' flags allow writing. The provider builds items with the four-argument constructor, which is the
''' only one that sets the interface that Val and Quality need.
''' </summary>
Public Class clsOPCItem
    Inherits MarshalByRefObject

    ''' <summary>
    ''' The values are bit flags: READWRITEABLE is READABLE Or WRITEABLE.
    ''' </summary>
    Public Enum OPCAccess As Short
        READABLE = 1
        WRITEABLE = 2
        READWRITEABLE = 3
    End Enum

    Public Enum OPCQuality As Short
        BAD = &H0
        UNCERTAIN = &H40S
        GOOD = &HC0S

        CONFIG_ERROR = &H4S
        NOT_CONNECTED = &H8S
        DEVICE_FAILURE = &HCS
        SENSOR_FAILURE = &H10S
        LAST_KNOWN = &H14S
        COMM_FAILURE = &H18S
        OUT_OF_SERVICE = &H1CS
        LAST_USABLE = &H44S
        SENSOR_CAL = &H50S
        EGU_EXCEEDED = &H54S
        SUB_NORMAL = &H58S
        LOCAL_OVERRIDE = &HD8S
    End Enum

    Private mName As String
    Private mAccess As OPCAccess
    Private mQuality As OPCQuality
    Private mReadVal As Object
    Private mWriteVal As Object
    Private mActive As Boolean
    Private mItemHandle As Int64
    Private mDevIF As OPCDeviceInterface


    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Val() As Object
        Get
            Return mDevIF.ReadValue(mItemHandle)
        End Get
    End Property

    Public WriteOnly Property SetPt() As Object
        Set(ByVal Value As Object)
            ' The bit test on access works like this: READWRITEABLE (3) And 2 gives 2, so the
            ' value is written; READABLE (1) And 2 gives 0, so the value is dropped without any
            ' signal.
            If (mAccess And OPCAccess.WRITEABLE) = OPCAccess.WRITEABLE Then
                mWriteVal = Value
                mDevIF.WriteValue(mItemHandle, Value)
            End If
        End Set
    End Property

    Public ReadOnly Property Quality() As OPCQuality
        Get
            Return mDevIF.GetQuality(mItemHandle)
        End Get
    End Property

    Public ReadOnly Property Access() As OPCAccess
        Get
            Return mAccess
        End Get
    End Property

    Public ReadOnly Property Active() As Boolean
        Get
            Return mActive
        End Get
    End Property

    Public Sub New()
        mActive = False
        mName = ""
        mQuality = OPCQuality.NOT_CONNECTED
        mAccess = OPCAccess.READABLE
        mReadVal = 0
        mWriteVal = 0
    End Sub

    Public Sub New(ByVal Name As String, ByVal Handle As Int64, ByVal Access As OPCAccess, ByVal DevIF As OPCDeviceInterface)
        mActive = True
        mName = Name
        mAccess = Access
        mItemHandle = Handle
        mDevIF = DevIF
    End Sub

    ''' <summary>
    ''' Because it is Friend, only code in the same assembly can mark an item inactive.
    ''' </summary>
    Friend Sub DeActivate()
        mActive = False
    End Sub

End Class
