<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNoHit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private mnuMain As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuOK = New System.Windows.Forms.MenuItem
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblNoHit = New System.Windows.Forms.Label
        Me.pbImage = New System.Windows.Forms.PictureBox
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuOK)
        '
        'mnuOK
        '
        Me.mnuOK.Text = "OK"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(3, 235)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(234, 30)
        Me.btnOK.TabIndex = 11
        Me.btnOK.Text = "OK"
        '
        'lblNoHit
        '
        Me.lblNoHit.Font = New System.Drawing.Font("Tahoma", 20.0!, System.Drawing.FontStyle.Bold)
        Me.lblNoHit.ForeColor = System.Drawing.Color.Red
        Me.lblNoHit.Location = New System.Drawing.Point(3, 196)
        Me.lblNoHit.Name = "lblNoHit"
        Me.lblNoHit.Size = New System.Drawing.Size(234, 36)
        Me.lblNoHit.Text = "No Hit"
        Me.lblNoHit.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblNoHit.Visible = False
        '
        'pbImage
        '
        Me.pbImage.Location = New System.Drawing.Point(3, 3)
        Me.pbImage.Name = "pbImage"
        Me.pbImage.Size = New System.Drawing.Size(234, 190)
        Me.pbImage.Visible = False
        '
        'frmNoHit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.pbImage)
        Me.Controls.Add(Me.lblNoHit)
        Me.Controls.Add(Me.btnOK)
        Me.Menu = Me.mnuMain
        Me.Name = "frmNoHit"
        Me.Text = "Mobile ID - No Hit"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents mnuOK As System.Windows.Forms.MenuItem
    Friend WithEvents lblNoHit As System.Windows.Forms.Label
    Friend WithEvents pbImage As System.Windows.Forms.PictureBox
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
End Class
