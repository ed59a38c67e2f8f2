''' <summary>
''' The answer screen of a fingerprint search or verification.
''' </summary>
Public Class clsMUGPDAFingerVerifyResponse

    Public Enum FingerVerifyType
        NotFound
    End Enum

    ''' <summary>
    ''' Shows the screen of eType modally until OK. With bShowImage set, oImageByteArray (an image
    ''' file's bytes) is shown on it.
    ''' </summary>
    Public Sub Display(ByVal eType As FingerVerifyType, ByVal bShowImage As Boolean, ByVal oImageByteArray() As Byte)
        Dim oForm As New frmFingerVerifyResponse
        If eType = FingerVerifyType.NotFound Then
            oForm.lblResponse.Text = "NOT FOUND"
            oForm.lblResponse.ForeColor = System.Drawing.Color.Red
            oForm.lblMessage.Text = "No record was found for the captured fingerprint(s)."
        End If
        If bShowImage = True And Not oImageByteArray Is Nothing Then
            oForm.picImage.Image = New System.Drawing.Bitmap(New System.IO.MemoryStream(oImageByteArray))
        End If
        oForm.ShowDialog()
        oForm.Dispose()
    End Sub

End Class
