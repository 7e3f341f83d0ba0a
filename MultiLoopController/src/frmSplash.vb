''' <summary>
''' Splash form that hides itself once Timer1 has ticked five times; Load and Activated both enable
''' the timer, and each tick counts SplashTime down from 5.
''' </summary>
Public NotInheritable Class frmSplash
    Dim SplashTime As Integer = 5

    Private Sub frmSplash_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Timer1.Enabled = True
        Me.Refresh()
    End Sub

    Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The counter is never reset, so if the form is activated again after hiding, it hides on
        ' the next tick.
        SplashTime -= 1

        If SplashTime <= 0 Then
            Me.Timer1.Enabled = False
            Me.Hide()
        End If

    End Sub
End Class
