''' <summary>
''' The logon form shown by clsMUGPDALogonUI.Display2.
''' </summary>
Public Class frmLogon

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmLogon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The password is asked for first when the user name is already known.
        If txtUserName.Text = "" Then
            Me.ActiveControl = txtUserName
        Else
            Me.ActiveControl = txtPassword
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'Make sure we have a user name
        If Len(Trim(txtUserName.Text)) = 0 Then
            MsgBox("You must enter a user name.", , Me.Text)
            txtUserName.Focus()
            Exit Sub
        End If
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
