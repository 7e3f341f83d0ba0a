Public Class frmChgName
    Private m_Name As String
    Public Property CtrlName() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
            ' Setting the name also fills the text box, so set this before showing the dialog to
            ' edit the current name.
            txtName.Text = m_Name
        End Set
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Only the exact empty string is rejected; a name made only of spaces passes.
        If txtName.Text = "" Then
            MsgBox("The controller name cannot be an empty string.")
            Exit Sub
        End If
        m_Name = txtName.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' Hides rather than closes, so CtrlName can still be read after the dialog returns.
        Me.Hide()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub
End Class
