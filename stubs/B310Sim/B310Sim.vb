' STAND-IN for the B310 I/O hardware (a device, not rebuilt). Serves each given COM port on TCP
' 127.0.0.1, port (B310_SIM_PORT or 47300) + n, where stubs/SerialPort.vb connects. One controller
' (number 0) per port with modules 0-7 (module ID = slot * 16, plus 1 for slot 7, the 0-5 V analog
' module #2: a low nibble of 0 marks an I/O module; firmware 2.0); config blocks are kept in memory.
' Raw input counts come from a text file re-read on every poll, lines "COMn module device count";
' the latest output image per pin goes to another text file, lines "COMn module pin type value
' period". The message format is the one described at the top of
' B310CTRL/src/clsB310ControlBus.vb.
'   usage: B310Sim.exe [--in INPUTFILE] [--out OUTPUTFILE] PORT [PORT ...]
'   (defaults b310sim_inputs.txt and b310sim_outputs.txt in the working folder)
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class SimPort
    Private Shared ReadOnly OutputImages As New SortedDictionary(Of String, String)
    Private miPort As Integer
    Private msInFile As String
    Private msOutFile As String
    Private moListener As TcpListener
    Private moClients As New List(Of TcpClient)
    Private mBlocks(62) As String

    Public Sub New(ByVal ComPort As Integer, ByVal InFile As String, ByVal OutFile As String)
        miPort = ComPort
        msInFile = InFile
        msOutFile = OutFile
    End Sub

    Private Shared Function TcpPort(ByVal ComPort As Integer) As Integer
        Dim sBase As String = Environment.GetEnvironmentVariable("B310_SIM_PORT")
        If String.IsNullOrEmpty(sBase) Then Return 47300 + ComPort
        Return CInt(sBase) + ComPort
    End Function

    Public Sub Start()
        moListener = New TcpListener(IPAddress.Loopback, TcpPort(miPort))
        moListener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        moListener.Start()
        Dim t As New Thread(AddressOf AcceptClients)
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>
    ''' Stops listening and drops every connection, as a device that is switched off.
    ''' </summary>
    Public Sub [Stop]()
        moListener.Stop()
        SyncLock moClients
            For Each c As TcpClient In moClients
                c.Close()
            Next
            moClients.Clear()
        End SyncLock
    End Sub

    Private Sub AcceptClients()
        Try
            Do
                Dim c As TcpClient = moListener.AcceptTcpClient()
                SyncLock moClients
                    moClients.Add(c)
                End SyncLock
                Dim t As New Thread(AddressOf Serve)
                t.IsBackground = True
                t.Start(c)
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Serve(ByVal State As Object)
        Dim c As TcpClient = State
        Dim s As NetworkStream = c.GetStream()
        Dim sLine As New StringBuilder
        Dim b As Integer
        Try
            Do
                b = s.ReadByte()
                If b < 0 Then Exit Do
                If b = 13 Then
                    Dim reply() As Byte = Encoding.ASCII.GetBytes(Answer(sLine.ToString().Trim()) & vbCr)
                    s.Write(reply, 0, reply.Length)
                    sLine.Length = 0
                Else
                    sLine.Append(ChrW(b))
                End If
            Loop
        Catch ex As Exception
        End Try
        c.Close()
    End Sub

    Private Function Answer(ByVal Request As String) As String
        Dim f() As String = Request.Split(" "c)
        If f.Length < 3 OrElse f(1) <> "0" Then Return "N " & If(f.Length > 2, f(1) & " " & f(2), "")
        Dim n As Integer = CInt(f(2))
        Select Case f(0)
            Case "P"
                If n < 0 Or n > 7 Then Return "N 0 " & n
                WriteOutputs(n, f)
                Return "R 0 " & n & " " & (n * 16 + If(n = 7, 1, 0)) & " 2.0 " & String.Join(" ", ReadInputs(n))
            Case "C"
                If n < 0 Or n > 62 Then Return "N 0 " & n
                Return ("D 0 " & n & " " & mBlocks(n)).TrimEnd()
            Case "W"
                If n < 0 Or n > 62 Then Return "N 0 " & n
                mBlocks(n) = If(f.Length > 3, f(3), "")
                Return "A 0 " & n
        End Select
        Return "N 0 " & n
    End Function

    Private Function ReadInputs(ByVal ModNum As Integer) As Integer()
        Dim counts(7) As Integer
        If File.Exists(msInFile) Then
            For Each sLine As String In File.ReadAllLines(msInFile)
                Dim f() As String = sLine.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If f.Length = 4 AndAlso f(0).ToUpper() = "COM" & miPort AndAlso f(1) = CStr(ModNum) AndAlso CInt(f(2)) >= 0 AndAlso CInt(f(2)) <= 7 Then
                    counts(CInt(f(2))) = CInt(f(3))
                End If
            Next
        End If
        Return counts
    End Function

    Private Sub WriteOutputs(ByVal ModNum As Integer, ByVal f() As String)
        Dim bChanged As Boolean = False
        SyncLock OutputImages
            For pin As Integer = 0 To f.Length - 4
                Dim sKey As String = "COM" & miPort & " " & ModNum & " " & pin
                Dim sValue As String = f(pin + 3).Replace(":", " ")
                Dim sOld As String = Nothing
                If Not OutputImages.TryGetValue(sKey, sOld) OrElse sOld <> sValue Then
                    OutputImages(sKey) = sValue
                    bChanged = True
                End If
            Next
            If bChanged Then
                Dim sb As New StringBuilder
                For Each kv In OutputImages
                    sb.Append(kv.Key & " " & kv.Value & vbLf)
                Next
                ' Written beside the file and moved over it, so a reader sees the old or the new
                ' file whole.
                File.WriteAllText(msOutFile & ".tmp", sb.ToString())
                If File.Exists(msOutFile) Then
                    File.Replace(msOutFile & ".tmp", msOutFile, Nothing)
                Else
                    File.Move(msOutFile & ".tmp", msOutFile)
                End If
            End If
        End SyncLock
    End Sub
End Class

Module Program
    Sub Main(ByVal args() As String)
        Dim sIn As String = "b310sim_inputs.txt"
        Dim sOut As String = "b310sim_outputs.txt"
        Dim ports As New List(Of SimPort)
        Dim i As Integer = 0
        Do While i < args.Length
            If args(i) = "--in" Then
                i += 1 : sIn = args(i)
            ElseIf args(i) = "--out" Then
                i += 1 : sOut = args(i)
            Else
                ports.Add(New SimPort(CInt(args(i)), sIn, sOut))
            End If
            i += 1
        Loop
        For Each p As SimPort In ports
            p.Start()
        Next
        Console.WriteLine("B310Sim serving " & ports.Count & " port(s); inputs " & sIn & ", outputs " & sOut)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
