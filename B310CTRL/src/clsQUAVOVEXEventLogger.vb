Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' Appends events to a log file. Only types at or above FilterLevel are written. Callers use many
''' names for the same few levels and targets, so the enums carry them as aliases. The file gets
''' every entry; the event log and the debug window are extra targets.
''' </summary>
Public Class clsQUAVOVEXEventLogger

    Public Enum LogType
        DbgMsg = 0
        QUAVOVEXTrace1 = DbgMsg
        INFO = 1
        Status = INFO
        Note = INFO
        ERR = 2
        [Error] = ERR
        Errors = ERR
        ErrException = ERR
        ltError = ERR
        Error_Normal = ERR
        Exception = ERR
        INFORMATION = ERR
    End Enum

    <Flags()> Public Enum LogTargets
        FILE = 1
        FileLog = FILE
        FileOnly = FILE
        Log = FILE
        LocalOnly = FILE
        ltDatabase = FILE
        B310Controller = FILE
        [Default] = FILE
        EventLog = 2
        Events = EventLog
        APPLICATIONLOG = EventLog
        DebugWnd = 4
    End Enum

    Private msFilePath As String
    Private msName As String
    Private meFilterLevel As LogType = LogType.DbgMsg
    Private moLock As New Object

    Public Property FilterLevel() As LogType
        Get
            FilterLevel = meFilterLevel
        End Get
        Set(ByVal Value As LogType)
            meFilterLevel = Value
        End Set
    End Property

    Public Sub New(ByVal FilePath As String, ByVal Name As String)
        msFilePath = FilePath
        msName = Name
    End Sub

    Public Sub LogEvent(ByVal Type As LogType, ByVal Targets As LogTargets, ByVal Message As String)
        If Type < meFilterLevel Then Exit Sub
        Dim sLine As String = Format(Now, "yyyy-MM-dd HH:mm:ss") & vbTab & msName & vbTab & Type.ToString() & vbTab & Message
        Try
            SyncLock moLock
                File.AppendAllText(msFilePath, sLine & vbCrLf)
            End SyncLock
            If (Targets And LogTargets.DebugWnd) <> 0 Then Debug.WriteLine(sLine)
            If (Targets And LogTargets.EventLog) <> 0 Then EventLog.WriteEntry(msName, Message)
        Catch ex As Exception
            ' Logging never stops the caller.
        End Try
    End Sub

End Class

Public Module modLogger
    ''' <summary>
    ''' The library's logger. Every caller checks it for Nothing first.
    ''' </summary>
    Public Logger As clsQUAVOVEXEventLogger = Nothing
End Module
