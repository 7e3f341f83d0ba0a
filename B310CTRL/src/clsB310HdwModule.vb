Option Strict Off
Option Explicit On

Imports System

''' <summary>
''' One I/O module of a controller: its identity from the last reply, the raw input counts, and
''' the output image that the bus sends on every poll. Loops own inputs and output pins by loop
''' number (-1 = free). The slot index fixes the layout: slots 5 and 7 are analog I/O modules
''' (outputs 0-2 4-20 mA or 0-5 V, 4-7 0-5 V), every other pin is an SPWM output; slot 0 has ten
''' outputs (pin 8 the dual-vessel light, pin 9 the alarm).
''' </summary>
Public Class clsB310HdwModule
    Implements IDisposable

    Public Enum ModIDType
        MID_IO = 0
        MID_05V = 1
    End Enum

    Public Enum IOType
        IO_INPUT = 0
        IO_OUTPUT = 1
    End Enum

    Public Structure InpDev
        Public LpAssgn As Integer
        Public InType As clsB310Loop.InType
        Public RawCount As Integer
    End Structure

    Public Structure OutDev
        Public LpAssgn As Integer
        Public Name As String
        Public OutType As clsB310Loop.OutType
        Public Value As Single
        Public Period As Integer
    End Structure

    Private Const MAX_MISSED As Integer = 3

    Private miIndex As Integer
    Private mbActive As Boolean
    Private miModID As Integer
    Private mfFWRev As Single
    Private miMissed As Integer
    Private mInputs(7) As InpDev
    Private mOutputs() As OutDev
    Private mfProbeSens(31) As Single
    Private moLock As New Object

    Public ReadOnly Property Active() As Boolean
        Get
            Active = mbActive
        End Get
    End Property

    Public ReadOnly Property ModID() As Integer
        Get
            ModID = miModID
        End Get
    End Property

    Public ReadOnly Property FWRev() As Single
        Get
            FWRev = mfFWRev
        End Get
    End Property

    Public Property ProbeSensitivity(ByVal Index As Integer) As Single
        Get
            If Index >= 0 And Index <= UBound(mfProbeSens) Then Return mfProbeSens(Index)
            Return 0
        End Get
        Set(ByVal Value As Single)
            If Index >= 0 And Index <= UBound(mfProbeSens) Then mfProbeSens(Index) = Value
        End Set
    End Property

    Public Sub New(ByVal Index As Integer)
        Dim i As Integer
        miIndex = Index
        If Index = 0 Then
            ReDim mOutputs(9)
        Else
            ReDim mOutputs(7)
        End If
        For i = 0 To UBound(mInputs)
            mInputs(i).LpAssgn = -1
        Next
        For i = 0 To UBound(mOutputs)
            mOutputs(i).LpAssgn = -1
        Next
    End Sub

    Public Function GetInputDevices() As InpDev()
        SyncLock moLock
            GetInputDevices = mInputs.Clone()
        End SyncLock
    End Function

    Public Function GetOutputDevices() As OutDev()
        SyncLock moLock
            GetOutputDevices = mOutputs.Clone()
        End SyncLock
    End Function

    ''' <summary>
    ''' Duty is the on-time in period units, so a duty equal to the period is full on.
    ''' </summary>
    Public Sub SetSPWM(ByVal Pin As Integer, ByVal Period As Integer, ByVal Duty As Integer)
        SetOutput(Pin, clsB310Loop.OutType.OT_SPWM, Duty, Period)
    End Sub

    ''' <summary>
    ''' Returns the pin's type, or OT_NONE when the pin does not exist or another loop owns it.
    ''' </summary>
    Public Function AssignOutputDevice(ByVal Pin As Integer, ByVal LoopNum As Integer, ByVal Name As String) As clsB310Loop.OutType
        SyncLock moLock
            If Pin < 0 Or Pin > UBound(mOutputs) Then Return clsB310Loop.OutType.OT_NONE
            If mOutputs(Pin).LpAssgn <> -1 And mOutputs(Pin).LpAssgn <> LoopNum Then Return clsB310Loop.OutType.OT_NONE
            mOutputs(Pin).LpAssgn = LoopNum
            mOutputs(Pin).Name = Name
            If miIndex = 5 Or miIndex = 7 Then
                If Pin < 3 Then Return clsB310Loop.OutType.OT_ANALOG_I
                Return clsB310Loop.OutType.OT_ANALOG_V
            End If
            Return clsB310Loop.OutType.OT_SPWM
        End SyncLock
    End Function

    Friend Function AssignInputDevice(ByVal Dev As Integer, ByVal LoopNum As Integer, ByVal Type As clsB310Loop.InType) As Boolean
        SyncLock moLock
            If Dev < 0 Or Dev > UBound(mInputs) Then Return False
            If mInputs(Dev).LpAssgn <> -1 And mInputs(Dev).LpAssgn <> LoopNum Then Return False
            mInputs(Dev).LpAssgn = LoopNum
            mInputs(Dev).InType = Type
            Return True
        End SyncLock
    End Function

    ''' <summary>
    ''' Frees an input or output held by LoopNum; a device held by another loop is left alone.
    ''' A freed output goes back to off.
    ''' </summary>
    Friend Sub ReleaseDevice(ByVal IsInput As Boolean, ByVal Dev As Integer, ByVal LoopNum As Integer)
        SyncLock moLock
            If IsInput Then
                If Dev >= 0 And Dev <= UBound(mInputs) AndAlso mInputs(Dev).LpAssgn = LoopNum Then
                    mInputs(Dev).LpAssgn = -1
                    mInputs(Dev).InType = clsB310Loop.InType.IT_NONE
                End If
            ElseIf Dev >= 0 And Dev <= UBound(mOutputs) AndAlso mOutputs(Dev).LpAssgn = LoopNum Then
                mOutputs(Dev) = New OutDev
                mOutputs(Dev).LpAssgn = -1
            End If
        End SyncLock
    End Sub

    Friend Function RawInput(ByVal Dev As Integer) As Integer
        SyncLock moLock
            If Dev >= 0 And Dev <= UBound(mInputs) Then Return mInputs(Dev).RawCount
            Return 0
        End SyncLock
    End Function

    ''' <summary>
    ''' Analog outputs go out in volts (0-5 V) or milliamps (4-20 mA, or 0-20 mA when mAmp0To20).
    ''' </summary>
    Friend Sub SetAnalogOut(ByVal Pin As Integer, ByVal Type As clsB310Loop.OutType, ByVal Percent As Single, ByVal mAmp0To20 As Boolean)
        Dim fValue As Single
        If Percent > 100 Then Percent = 100
        If Percent < 0 Then Percent = 0
        If Type = clsB310Loop.OutType.OT_ANALOG_V Then
            fValue = Percent * 0.05!
        ElseIf mAmp0To20 Then
            fValue = Percent * 0.2!
        Else
            fValue = 4 + Percent * 0.16!
        End If
        SetOutput(Pin, Type, fValue, 0)
    End Sub

    Private Sub SetOutput(ByVal Pin As Integer, ByVal Type As clsB310Loop.OutType, ByVal Value As Single, ByVal Period As Integer)
        SyncLock moLock
            If Pin < 0 Or Pin > UBound(mOutputs) Then Exit Sub
            mOutputs(Pin).OutType = Type
            mOutputs(Pin).Value = Value
            mOutputs(Pin).Period = Period
        End SyncLock
    End Sub

    ''' <summary>
    ''' The output part of a poll request: per pin "type:value:period", separated by spaces.
    ''' </summary>
    Friend Function OutputImage() As String
        Dim i As Integer
        Dim sImage As String = ""
        SyncLock moLock
            For i = 0 To UBound(mOutputs)
                sImage = sImage & " " & CInt(mOutputs(i).OutType) & ":" & mOutputs(i).Value.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & mOutputs(i).Period
            Next
        End SyncLock
        Return sImage
    End Function

    Friend Sub ReplyReceived(ByVal ModID As Integer, ByVal FWRev As Single, ByVal Counts() As Integer)
        Dim i As Integer
        SyncLock moLock
            miModID = ModID
            mfFWRev = FWRev
            For i = 0 To Math.Min(UBound(Counts), UBound(mInputs))
                mInputs(i).RawCount = Counts(i)
            Next
            miMissed = 0
            mbActive = True
        End SyncLock
    End Sub

    Friend Sub ReplyMissed()
        SyncLock moLock
            miMissed = miMissed + 1
            If miMissed >= MAX_MISSED Then mbActive = False
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mbActive = False
    End Sub

End Class
