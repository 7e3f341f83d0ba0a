' STAND-IN: replaces System.IO.Ports.SerialPort inside B310CTRL when it is built off Windows, where
' Mono cannot drive a serial port. "COMn" is carried over TCP to 127.0.0.1, port (base + n), base
' from the environment variable B310_SIM_PORT (47300 when unset); stubs/B310Sim answers there in
' place of the B310 hardware. Only the members that clsB310ControlBus calls.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Public Class SerialPort
    Implements IDisposable

    Private msPortName As String
    Private moClient As TcpClient
    Private moStream As NetworkStream
    Private moPending As New StringBuilder
    Public NewLine As String = vbLf
    Public ReadTimeout As Integer = -1

    Public Sub New(ByVal PortName As String, ByVal BaudRate As Integer)
        msPortName = PortName
    End Sub

    Public ReadOnly Property IsOpen() As Boolean
        Get
            IsOpen = Not moClient Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Fails, as a missing port would, when nothing listens for this port number.
    ''' </summary>
    Public Sub Open()
        Dim iBase As Integer = 47300
        Dim sBase As String = Environment.GetEnvironmentVariable("B310_SIM_PORT")
        If Not String.IsNullOrEmpty(sBase) Then iBase = CInt(sBase)
        Try
            moClient = New TcpClient("127.0.0.1", iBase + CInt(msPortName.Substring(3)))
        Catch ex As SocketException
            moClient = Nothing
            Throw New IOException("The port '" & msPortName & "' does not exist.", ex)
        End Try
        moClient.NoDelay = True
        moStream = moClient.GetStream()
    End Sub

    Public Sub Write(ByVal Text As String)
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(Text)
        moStream.Write(bytes, 0, bytes.Length)
    End Sub

    Public Sub DiscardInBuffer()
        Dim buffer(255) As Byte
        moPending.Length = 0
        Do While moStream.DataAvailable
            If moStream.Read(buffer, 0, buffer.Length) = 0 Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Reads up to NewLine. Throws TimeoutException after ReadTimeout ms, IOException when the
    ''' other side has gone.
    ''' </summary>
    Public Function ReadLine() As String
        Dim iRead As Integer
        Dim iEnd As Integer
        Dim buffer(255) As Byte
        moClient.ReceiveTimeout = ReadTimeout
        Do
            iEnd = moPending.ToString().IndexOf(NewLine)
            If iEnd >= 0 Then
                ReadLine = moPending.ToString(0, iEnd)
                moPending.Remove(0, iEnd + NewLine.Length)
                Exit Function
            End If
            Try
                iRead = moStream.Read(buffer, 0, buffer.Length)
            Catch ex As IOException When TypeOf ex.InnerException Is SocketException AndAlso
                (CType(ex.InnerException, SocketException).SocketErrorCode = SocketError.TimedOut Or
                 CType(ex.InnerException, SocketException).SocketErrorCode = SocketError.WouldBlock)
                Throw New TimeoutException("The operation has timed out.")
            End Try
            If iRead = 0 Then Throw New IOException("The port '" & msPortName & "' is closed.")
            moPending.Append(Encoding.ASCII.GetString(buffer, 0, iRead))
        Loop
    End Function

    Public Sub Close()
        If Not moClient Is Nothing Then moClient.Close()
        moClient = Nothing
        moStream = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub

End Class
