' Exposes the loops held in goLoops to an OPC provider through OPCDeviceInterface, with each item
' handle encoding an item type, a controller index and a channel. ReadValue returns numeric values
' as Double and the control mode as text, GetQuality reports Good or Bad, and WriteValue accepts
' only setpoint writes, saving changed values through SaveDBValue. A loop of type LT_NONE, an
' inactive loop or any exception gives 0.0, Bad quality or False.
Option Strict On
Option Explicit On 

Imports RemoteOPCProvider
Imports System.Data.OleDb
Imports B310CTRL.clsB310Loop
Imports MultiLoopController.RalmeVo
Public Class clsGenericOPCInterface
    Implements OPCDeviceInterface

    ''' <summary>
    ''' These values are the part of a handle above the low byte, that is Handle \ 256.
    ''' </summary>
    Enum ItemType As Short
        PV = 1
        SP = 2
        OU = 3
        MD = 4
        UN = 5
    End Enum

    Public Function ReadValue(ByVal Handle As Long) As Object Implements RemoteOPCProvider.OPCDeviceInterface.ReadValue
        Dim lngDevice As ItemType
        Dim ctl As Integer
        Dim chn As Integer

        ' Example: Handle 541 gives 541 \ 256 = 2 (SP), 541 Mod 256 = 29 so ctl = 29 \ 8 = 3, and
        ' chn = 541 Mod 8 = 5.
        lngDevice = CType((Handle \ 256), ItemType)
        ctl = CType((Handle Mod 256) \ 8, Integer)
        chn = CType(Handle Mod 8, Integer)

        ' Handle Mod 8 is negative only for a negative Handle, which this rejects.
        If chn > 7 Or chn < 0 Then Return 0.0#
        If goLoops(chn, ctl) Is Nothing Then Return 0.0#

        Try
            ' Because "=" binds tighter than Not, this reads as (LoopType is not LT_NONE) And
            ' Active.
            If Not goLoops(chn, ctl).LoopType = clsB310Loop.LpType.LT_NONE And goLoops(chn, ctl).Active Then
                Select Case lngDevice
                    Case ItemType.PV
                        ReadValue = CType(goLoops(chn, ctl).CurrValue, Double)
                    Case ItemType.SP
                        ReadValue = CType(goLoops(chn, ctl).SetPoint, Double)
                    Case ItemType.UN
                        ReadValue = goLoops(chn, ctl).Units
                    Case ItemType.OU
                        ReadValue = CType(goLoops(chn, ctl).OutPercent, Double)
                    Case ItemType.MD
                        ' Mode is sent as text.
                        Select Case goLoops(chn, ctl).ControlMode
                            Case clsB310Loop.ContMode.CM_AUTO
                                ReadValue = "Auto"
                            Case clsB310Loop.ContMode.CM_MANUAL
                                ReadValue = "Manual"
                            Case clsB310Loop.ContMode.CM_OFF
                                ReadValue = "Off"
                            Case clsB310Loop.ContMode.CM_ON
                                ReadValue = "On"
                            Case Else
                                ReadValue = ""
                        End Select
                    ' An unrecognised item type reads as 0.0 rather than raising an error.
                    Case Else
                        ReadValue = 0.0#
                End Select
            Else
                ReadValue = 0.0#
            End If
        Catch ex As Exception
            ' Any exception, such as a failed conversion of a loop property, is read as 0.0.
            ReadValue = 0.0#
        End Try

    End Function
    Public Function GetQuality(ByVal Handle As Long) As Short Implements OPCDeviceInterface.GetQuality
        Dim lngDevice As ItemType
        Dim ctl As Integer
        Dim chn As Integer

        lngDevice = CType((Handle \ 256), ItemType)
        ctl = CType((Handle Mod 256) \ 8, Integer)
        chn = CType(Handle Mod 8, Integer)
        If chn < 0 Or chn > 7 Then Return 0
        If goLoops(chn, ctl) Is Nothing Then Return 0

        Try
            ' Unit availability is taken from controller 0 on the channel's bus, whatever ctl is.
            If (Not goLoops(chn, ctl).LoopType = clsB310Loop.LpType.LT_NONE) And goLoops(chn, ctl).Active And objControlBus(chn).Controllers(0).Active Then
                ' &HC0 is OPC Good quality, for an active loop, as ReadValue and WriteValue need,
                ' while its unit answers; 0 is Bad, which is also the default returned when an
                ' exception is caught.
                GetQuality = &HC0
            Else
                GetQuality = 0
            End If
        Catch ex As Exception

        End Try
    End Function
    Public Function WriteValue(ByVal Handle As Long, ByVal Value As Object) As Boolean Implements OPCDeviceInterface.WriteValue
        Dim lngDevice As ItemType
        Dim ctl As Integer
        Dim chn As Integer

        lngDevice = CType((Handle \ 256), ItemType)
        ctl = CType((Handle Mod 256) \ 8, Integer)
        chn = CType(Handle Mod 8, Integer)

        If chn > 7 Or chn < 0 Then Return False
        If goLoops(chn, ctl) Is Nothing Then Return False
        Try
            If Not goLoops(chn, ctl).LoopType = clsB310Loop.LpType.LT_NONE And goLoops(chn, ctl).Active Then
                Select Case lngDevice
                    Case ItemType.SP
                        Try
                            ' Comparing first means an unchanged value skips both the loop update
                            ' and the database save. If Value cannot be converted to Single, the
                            ' inner Catch shows a message box and execution falls through to
                            ' Return False.
                            If goLoops(chn, ctl).SetPoint <> CType(Value, Single) Then
                                goLoops(chn, ctl).SetPoint = CType(Value, Single)
                                ' The value is passed to SaveDBValue as a string under the
                                ' "Setpoint" name.
                                SaveDBValue(chn, ctl, "Setpoint", CType(Value, String), True)
                            End If
                            Return True
                        Catch ex1 As Exception
                            Dim strMsg As String = "clsGenericOPCInterface: " & ex1.ToString
                            MsgBox(strMsg)
                        End Try
                    ' PV, OU, MD and UN items are read-only, so writes to them are refused.
                    Case Else
                        Return False
                End Select
            End If
        Catch ex As Exception

        End Try

        Return False
    End Function

End Class
