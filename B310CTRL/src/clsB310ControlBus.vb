Option Strict Off
Option Explicit On

Imports System
Imports System.IO.Ports
Imports System.Threading

' **************************************************************************************************
'   Message format on the serial bus: one ASCII line per message, ending in CR, fields split by
'   single spaces. <c> is the controller (0-3), <m> the module (0-7), <b> a config block (0-62).
'       poll request    P <c> <m> <t:v:p> ...       one field per output pin: t the OutType number,
'                                                   v the duty (SPWM, in period units) or the
'                                                   volts / milliamps (analog), p the SPWM period
'       poll reply      R <c> <m> <ModID> <FWRev> <count> ...   one raw count per input device
'       no such unit    N <c> <m or b>
'       read block      C <c> <b>                   reply   D <c> <b> <data as hex, may be empty>
'       write block     W <c> <b> <data as hex>     reply   A <c> <b>
' **************************************************************************************************

''' <summary>
''' One serial bus (one COM port) with controllers 0-3. StartComm opens the port and starts the
''' poll thread, which exchanges one request and reply per module of each controller. A module is
''' active after a reply and inactive after three missed; a controller is active while any of its
''' modules is.
''' </summary>
Public Class clsB310ControlBus
    Implements IDisposable

    Private Const NUM_CONTROLLERS As Integer = 4
    Private Const REPLY_TIMEOUT As Integer = 200     ' ms to wait for a reply
    Private Const POLL_PAUSE As Integer = 50         ' ms between poll cycles

    Private miPortNum As Integer
    Private miBaudRate As Integer
    Private moPort As SerialPort
    Private moPortLock As New Object
    Private moPollThread As Thread
    Private mbStop As Boolean
    Private mbDisposed As Boolean
    Private objController(NUM_CONTROLLERS - 1) As clsB310Controller

    Public Sub New(ByVal PortNumber As Integer, ByVal BaudRate As Integer)
        Dim i As Integer
        miPortNum = PortNumber
        miBaudRate = BaudRate
        For i = 0 To NUM_CONTROLLERS - 1
            objController(i) = New clsB310Controller(i, Me)
        Next
    End Sub

    ''' <summary>
    ''' Valid indexes are 0 to 3; any other index returns Nothing.
    ''' </summary>
    Public ReadOnly Property Controllers(ByVal Index As Integer) As clsB310Controller
        Get
            If Index < 0 Or Index > UBound(objController) Then
                Controllers = Nothing
            Else
                Controllers = objController(Index)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The port number while the port is open, 0 while it is closed.
    ''' </summary>
    Public ReadOnly Property CommPort() As Integer
        Get
            SyncLock moPortLock
                If Not moPort Is Nothing AndAlso moPort.IsOpen Then
                    CommPort = miPortNum
                Else
                    CommPort = 0
                End If
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Version = GetType(clsB310ControlBus).Assembly.GetName().Version.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Opens the port (again, if it was closed) and starts the poll thread. A busy or missing
    ''' port is logged and leaves the bus inactive; nothing is thrown.
    ''' </summary>
    Public Sub StartComm()
        If mbDisposed Then Exit Sub
        Try
            SyncLock moPortLock
                If moPort Is Nothing OrElse Not moPort.IsOpen Then
                    ClosePort()
                    moPort = New SerialPort("COM" & miPortNum, miBaudRate)
                    moPort.NewLine = vbCr
                    moPort.ReadTimeout = REPLY_TIMEOUT
                    moPort.Open()
                End If
            End SyncLock
        Catch ex As Exception
            ClosePort()
            If Not Logger Is Nothing Then
                Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, "Unable to open COM" & miPortNum & ". " & ex.Message)
            End If
        End Try
        If moPollThread Is Nothing OrElse Not moPollThread.IsAlive Then
            mbStop = False
            moPollThread = New Thread(AddressOf PollThread)
            moPollThread.IsBackground = True
            moPollThread.Start()
        End If
    End Sub

    Private Sub ClosePort()
        SyncLock moPortLock
            If Not moPort Is Nothing Then
                Try
                    moPort.Close()
                    moPort.Dispose()
                Catch ex As Exception
                End Try
                moPort = Nothing
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sends one request and returns its reply split into fields, or Nothing when no reply for
    ''' the same command letter, controller and number came. A broken link closes the port.
    ''' </summary>
    Private Function Exchange(ByVal Request As String, ByVal ReplyCode As String) As String()
        Dim sFields() As String
        SyncLock moPortLock
            If moPort Is Nothing OrElse Not moPort.IsOpen Then Return Nothing
            Try
                moPort.DiscardInBuffer()
                moPort.Write(Request & vbCr)
                sFields = moPort.ReadLine().Trim().Split(" "c)
            Catch ex As TimeoutException
                Return Nothing
            Catch ex As Exception
                If Not Logger Is Nothing Then
                    Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, "Lost COM" & miPortNum & ". " & ex.Message)
                End If
                ClosePort()
                Return Nothing
            End Try
        End SyncLock
        Dim sRequest() As String = Request.Split(" "c)
        If sFields.Length < 3 OrElse sFields(0) <> ReplyCode OrElse sFields(1) <> sRequest(1) OrElse sFields(2) <> sRequest(2) Then
            Return Nothing
        End If
        Return sFields
    End Function

    Private Sub PollThread()
        Dim c As Integer
        Dim m As Integer
        Dim i As Integer
        Dim bActive As Boolean
        Dim oModule As clsB310HdwModule
        Dim sReply() As String
        Dim iCounts() As Integer
        Do While Not mbStop
            For c = 0 To NUM_CONTROLLERS - 1
                bActive = False
                For m = 0 To 7
                    If mbStop Then Exit Sub
                    oModule = objController(c).HdwModules(m)
                    sReply = Exchange("P " & c & " " & m & oModule.OutputImage(), "R")
                    If sReply Is Nothing OrElse sReply.Length < 5 Then
                        oModule.ReplyMissed()
                    Else
                        ReDim iCounts(sReply.Length - 6)
                        For i = 0 To UBound(iCounts)
                            iCounts(i) = CInt(sReply(i + 5))
                        Next
                        oModule.ReplyReceived(CInt(sReply(3)), Single.Parse(sReply(4), Globalization.CultureInfo.InvariantCulture), iCounts)
                    End If
                    bActive = bActive Or oModule.Active
                Next
                If objController(c).Active <> bActive Then
                    objController(c).SetActive(bActive)
                End If
            Next
            Thread.Sleep(POLL_PAUSE)
        Loop
    End Sub

    Friend Function ReadConfig(ByVal Ctrl As Integer, ByVal BlockNum As Integer) As Byte()
        Dim sReply() As String = Exchange("C " & Ctrl & " " & BlockNum, "D")
        Dim i As Integer
        Dim Data() As Byte
        If sReply Is Nothing Then Return Nothing
        If sReply.Length < 4 Then Return New Byte() {}
        ReDim Data(sReply(3).Length \ 2 - 1)
        For i = 0 To UBound(Data)
            Data(i) = Convert.ToByte(sReply(3).Substring(i * 2, 2), 16)
        Next
        Return Data
    End Function

    Friend Function WriteConfig(ByVal Ctrl As Integer, ByVal BlockNum As Integer, ByVal Data() As Byte) As Boolean
        Return Not Exchange("W " & Ctrl & " " & BlockNum & " " & BitConverter.ToString(Data).Replace("-", ""), "A") Is Nothing
    End Function

    ''' <summary>
    ''' Stops and joins the poll thread and frees the port before it returns, then disposes the
    ''' controllers. A second call does nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim i As Integer
        If mbDisposed Then Exit Sub
        mbDisposed = True
        mbStop = True
        If Not moPollThread Is Nothing Then moPollThread.Join()
        ClosePort()
        For i = 0 To UBound(objController)
            objController(i).Dispose()
        Next
    End Sub

End Class
