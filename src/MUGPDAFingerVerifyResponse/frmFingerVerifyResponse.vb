''' <summary>
''' The form shown by clsMUGPDAFingerVerifyResponse.Display.
''' </summary>
Public Class frmFingerVerifyResponse

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
