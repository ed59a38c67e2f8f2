''' <summary>
''' The form shown by clsMUGPDACaptureUI.Display: the front image above the record's prompts and
''' values.
''' </summary>
Public Class frmCaptureUI

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
