''' <summary>
''' The logon dialog of the programs: asks for the user name and password.
''' </summary>
Public Class clsMUGPDALogonUI

    ''' <summary>
    ''' Shows the logon dialog with the last user name filled in. Returns True on OK, with the
    ''' typed user name and password in sUserName and sPassword; False on Cancel, leaving them as
    ''' they were.
    ''' </summary>
    Public Function Display2(ByRef sUserName As String, ByRef sPassword As String) As Boolean
        Dim oForm As New frmLogon
        oForm.txtUserName.Text = sUserName
        If oForm.ShowDialog() <> DialogResult.OK Then
            oForm.Dispose()
            Return False
        End If
        sUserName = oForm.txtUserName.Text
        sPassword = oForm.txtPassword.Text
        oForm.Dispose()
        Return True
    End Function

End Class
