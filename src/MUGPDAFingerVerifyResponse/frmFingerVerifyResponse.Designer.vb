Partial Class frmFingerVerifyResponse
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblResponse As System.Windows.Forms.Label
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents picImage As System.Windows.Forms.PictureBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblResponse = New System.Windows.Forms.Label
        Me.lblMessage = New System.Windows.Forms.Label
        Me.picImage = New System.Windows.Forms.PictureBox
        Me.btnOK = New System.Windows.Forms.Button
        '
        'lblResponse
        '
        Me.lblResponse.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lblResponse.Location = New System.Drawing.Point(8, 16)
        Me.lblResponse.Size = New System.Drawing.Size(224, 40)
        Me.lblResponse.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(8, 64)
        Me.lblMessage.Size = New System.Drawing.Size(224, 40)
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'picImage
        '
        Me.picImage.Location = New System.Drawing.Point(56, 108)
        Me.picImage.Size = New System.Drawing.Size(128, 120)
        Me.picImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(88, 240)
        Me.btnOK.Size = New System.Drawing.Size(64, 24)
        Me.btnOK.Text = "OK"
        '
        'frmFingerVerifyResponse
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(240, 272)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.Add(Me.lblResponse)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.picImage)
        Me.Controls.Add(Me.btnOK)
        Me.Text = "Search Result"

    End Sub

End Class
