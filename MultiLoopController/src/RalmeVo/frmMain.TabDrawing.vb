' Owner-draws the unit tabs of tabDispUnits so each header shows whether its unit's controller is
' active. The unit number comes from the last character of the tab page's name and indexes the
' shared objController array. The selected tab is filled white, with its title black if the
' controller is active and red otherwise. Unselected tabs are filled WhiteSmoke if the controller
' is active or Pink if not, always with a black title. A tab with no matching controller is drawn
' as inactive.
Option Strict Off
Option Explicit On
Imports System.Math
Imports Microsoft.Win32

Imports RemoteOPCProvider.clsOPCConnection
Imports RemoteOPCProvider.clsOPCProvider

imports B310CTRL.clsB310Controller
imports B310CTRL.clsB310ControlBus
Imports B310CTRL.clsB310Loop
Imports B310CTRL.clsQUAVOVEXEventLogger


Namespace RalmeVo
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' READWRITEABLE equals READABLE Or WRITEABLE, 1 Or 2 = 3, so the values can be tested as bits.
    ''' </summary>
    Public Enum OPCAccess As Short
        READABLE = 1
        WRITEABLE = 2
        READWRITEABLE = 3
    End Enum

    Public Enum ItemType As Short
        PV = 1
        SP = 2
        OU = 3
        MD = 4
        UN = 5
    End Enum


    Private Sub tabDispUnits_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles tabDispUnits.DrawItem
        ' status color changes are included here
        Dim theBrush As Brush ' Used to paint with
        Dim theGraphics As Graphics = e.Graphics ' Used to paint with
        Dim theRect As RectangleF ' Rectangular area that will be painted
        Dim theFormat As StringFormat = New StringFormat ' formatting for text in the rectangle
        Dim thePage As TabPage = Me.tabDispUnits.TabPages(e.Index) ' The page we are currently painting
        ' Shifting the top down 2 pixels and shrinking the height by 2 keeps the bottom edge fixed
        ' while lowering the centered text.
        theRect = New RectangleF( _
           e.Bounds.X, e.Bounds.Y + 2, e.Bounds.Width, e.Bounds.Height - 2)
        Dim iUnit As Integer = -1

        ' Only the final character is read, so a page named tabUnit3 maps to unit 3; a name that
        ' does not end in a digit leaves iUnit at -1.
        If IsNumeric(Microsoft.VisualBasic.Right(thePage.Name, 1)) = True Then
            iUnit = CType(Microsoft.VisualBasic.Right(thePage.Name, 1), Integer)
        End If

        theFormat.Alignment = StringAlignment.Center
        Dim theTitle As String = thePage.Text

        If Me.tabDispUnits.SelectedIndex = e.Index Then
            theBrush = New SolidBrush(Color.White)

            theGraphics.FillRectangle(theBrush, e.Bounds)
            theBrush.Dispose()

            ' AndAlso short-circuits, so objController(-1) is never evaluated for a tab without a
            ' unit digit.
            If (iUnit >= 0) AndAlso (objController(iUnit) IsNot Nothing) Then
                If objController(iUnit).Active Then
                    theBrush = New SolidBrush(Color.Black)
                Else
                    theBrush = New SolidBrush(Color.Red)
                End If
            Else
                theBrush = New SolidBrush(Color.Red)
            End If

            theGraphics.DrawString(theTitle, Me.tabDispUnits.Font, theBrush, theRect, theFormat)
        Else
            If (iUnit >= 0) AndAlso (objController(iUnit) IsNot Nothing) Then
                If objController(iUnit).Active Then
                    theBrush = New SolidBrush(Color.WhiteSmoke)
                Else
                    theBrush = New SolidBrush(Color.Pink)
                End If
            Else
                theBrush = New SolidBrush(Color.Pink)
            End If

            theGraphics.FillRectangle(theBrush, e.Bounds)
            theBrush.Dispose()
            theBrush = New SolidBrush(Color.Black)

            theGraphics.DrawString(theTitle, Me.tabDispUnits.Font, theBrush, theRect, theFormat)
        End If

        ' The fill brushes are disposed before being replaced, so this disposes only the brush
        ' used for the title text.
        theBrush.Dispose()
        theFormat.Dispose()

    End Sub

End Class
End Namespace
