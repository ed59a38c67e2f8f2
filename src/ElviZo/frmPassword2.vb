''' <summary>
''' Asks for the old password and a confirmed new one for a given user, without calling the server:
''' the caller changes the password with what Display returns.
''' </summary>
Public Class frmPassword2

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shows the form modally with the user name. Returns True on OK, with the typed passwords in
    ''' sOldPassword and sNewPassword; False on Cancel, leaving them as they were.
    ''' </summary>
    Public Function Display(ByVal sUserName As String, ByRef sOldPassword As String, ByRef sNewPassword As String) As Boolean
        txtUserName.Text = sUserName
        If Me.ShowDialog() <> DialogResult.OK Then Return False
        sOldPassword = txtOldPassword.Text
        sNewPassword = txtNewPassword.Text
        Return True
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'Make sure the New Password and the Confirm Password match.
        If (txtNewPassword.Text <> txtConfirmPassword.Text) Then
            MsgBox("The new passwords do not match. Please retype them.", , Me.Text)
            txtConfirmPassword.Focus()
            Exit Sub
        End If

        'Make sure we have something in the New Password
        If Len(txtNewPassword.Text) = 0 Then
            MsgBox("You must enter and confirm the new password.", , Me.Text)
            txtNewPassword.Focus()
            Exit Sub
        End If

        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
