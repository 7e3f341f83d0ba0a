' Reports unhandled UI-thread exceptions by showing the message, exception type and stack trace in
' an Abort/Retry/Ignore box, and exits the application only when the user picks Abort. If anything
' in that path throws, a plain fatal-error box is shown and the application exits anyway.
Option Strict On
Option Explicit On 

Public Class clsAppExcHandler
    Public Sub Application_ThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)

        Try

            Dim dlgResult As DialogResult = _
                    ShowThreadExceptionDialog(e.Exception)

            ' Retry and Ignore both simply return, so the application keeps running after the
            ' exception.
            If dlgResult = Windows.Forms.DialogResult.Abort Then

                Application.Exit()

            End If

        Catch

            Try

                MessageBox.Show("Fatal Error", "Fatal Error", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Stop)

            Finally

                ' Being in Finally, the exit still happens even if the fallback message box itself
                ' throws.
                Application.Exit()

            End Try

        End Try

    End Sub

    Private Function ShowThreadExceptionDialog(ByVal ex As Exception) _
            As DialogResult

        Dim strMessage As String = "Unhandled Exception:" & ControlChars.CrLf & _
                ControlChars.CrLf & ex.Message & ControlChars.CrLf & ControlChars.CrLf & _
                ex.GetType.ToString & ControlChars.CrLf & ControlChars.CrLf & _
                "Stack Trace:" & ControlChars.CrLf & ex.StackTrace

        Return MessageBox.Show(strMessage, "Application Error", _
                MessageBoxButtons.AbortRetryIgnore, _
                MessageBoxIcon.Stop)

    End Function
End Class
