Partial Class frmImageImport
	Inherits System.Windows.Forms.Form
	'Form reference overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Friend WithEvents btnOK As System.Windows.Forms.Button
	Friend WithEvents btnAction As System.Windows.Forms.Button
	Friend WithEvents lblImageDisplay As System.Windows.Forms.Label
	Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
	Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents Timer1 As System.Windows.Forms.Timer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnAction = New System.Windows.Forms.Button
        Me.lblImageDisplay = New System.Windows.Forms.Label
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(0, 40)
        Me.btnCancel.Size = New System.Drawing.Size(56, 24)
        Me.btnCancel.Text = "Cancel"
        '
        'Timer1
        '
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(0, 72)
        Me.btnOK.Size = New System.Drawing.Size(56, 24)
        Me.btnOK.Text = "OK"
        '
        'btnAction
        '
        Me.btnAction.Location = New System.Drawing.Point(0, 8)
        Me.btnAction.Size = New System.Drawing.Size(56, 24)
        Me.btnAction.Text = "Live"
        '
        'lblImageDisplay
        '
        Me.lblImageDisplay.Location = New System.Drawing.Point(72, 8)
        Me.lblImageDisplay.Size = New System.Drawing.Size(152, 203)
        '
        'frmImageImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(234, 272)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblImageDisplay)
        Me.Controls.Add(Me.btnAction)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Menu = Me.mnuMain
        Me.Text = "MV100 Image Import"

    End Sub
End Class
