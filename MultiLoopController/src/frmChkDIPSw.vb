''' <summary>
''' Dialog whose OK button reports the chkNoShow checkbox through DialogResult: OK when ticked,
''' Cancel when not.
''' </summary>
Public Class frmChkDIPSw

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Setting DialogResult closes a modally shown form, so the caller gets the checkbox state
        ' as the return value.
        If chkNoShow.Checked Then
            DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub
End Class
