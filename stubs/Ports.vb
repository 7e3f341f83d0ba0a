' STAND-IN for My.Computer.Ports, compiled into the program only off Windows: Mono lists serial
' ports as /dev/tty* names, while the program expects "COM" plus a number. This lists COM1 to COM8,
' the ports of the stand-in machine; the program's own scan then probes each one with a bus.
Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel

Namespace My

    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property Ports() As StandInPorts
            Get
                Return New StandInPorts
            End Get
        End Property
    End Class

    Friend Class StandInPorts
        Public ReadOnly Property SerialPortNames() As ReadOnlyCollection(Of String)
            Get
                Dim names As New List(Of String)
                For i As Integer = 1 To 8
                    names.Add("COM" & i)
                Next
                Return New ReadOnlyCollection(Of String)(names)
            End Get
        End Property
    End Class

End Namespace
