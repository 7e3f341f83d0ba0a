' STAND-IN for the OPC server program that reads the program's loops over .NET remoting (a host
' program outside this repository, not rebuilt). It connects to tcp://localhost:3488/OPCProvider,
' registers as a client, prints every item's name, value, quality and access, optionally writes a
' value to one item and reads it back, and unregisters.
'   usage: OPCClient.exe [ITEM VALUE] [--hold]
'   --hold stays registered until Enter is pressed (while it is, the program refuses to remove
'   modules and loops).
Option Strict Off
Option Explicit On

Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports RemoteOPCProvider

Module Program
    Sub Main(ByVal args() As String)
        Dim bHold As Boolean = args.Contains("--hold")
        Dim sArgs() As String = args.Where(Function(a) a <> "--hold").ToArray()
        ChannelServices.RegisterChannel(New TcpClientChannel(), False)
        Dim conn As clsOPCConnection = Activator.GetObject(GetType(clsOPCConnection), "tcp://localhost:3488/OPCProvider")
        conn.RegsiterClient()
        Try
            Dim names() As String = conn.GetProviderItemNames().Split("|"c)
            PrintItems(conn, names)
            If sArgs.Length >= 2 Then
                Dim i As Integer = Array.IndexOf(names, sArgs(0))
                If i < 0 Then
                    Console.WriteLine("No item " & sArgs(0))
                Else
                    Dim d As Double
                    If Double.TryParse(sArgs(1), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then
                        conn.SetProviderItemValue(i, d)
                    Else
                        conn.SetProviderItemValue(i, sArgs(1))
                    End If
                    Console.WriteLine("wrote " & sArgs(0) & " = " & sArgs(1) & ", reads " & conn.GetProviderItemValues().Split("|"c)(i))
                End If
            End If
            If bHold Then
                Console.WriteLine("Registered; press Enter to unregister.")
                Console.ReadLine()
            End If
        Finally
            conn.UnRegisterClient()
        End Try
    End Sub

    Private Sub PrintItems(ByVal conn As clsOPCConnection, ByVal names() As String)
        Dim values() As String = conn.GetProviderItemValues().Split("|"c)
        Dim quality() As String = conn.GetProviderItemQuality().Split("|"c)
        Dim access() As String = conn.GetProviderItemAccess().Split("|"c)
        For i = 0 To conn.GetProviderItemCount() - 1
            Console.WriteLine(names(i) & vbTab & values(i) & vbTab & quality(i) & vbTab & access(i))
        Next
    End Sub
End Module
