Partial Class frmFingerImport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents m_oMV100 As CrossMatch.Hardware.Handheld.MV100
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblFingerDisplay As System.Windows.Forms.Label
    Friend WithEvents cboFinger As System.Windows.Forms.ComboBox
    Friend WithEvents lblFingerPrompt As System.Windows.Forms.Label
    Friend WithEvents btnAction As System.Windows.Forms.Button
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblFingerDisplay = New System.Windows.Forms.Label
        Me.cboFinger = New System.Windows.Forms.ComboBox
        Me.lblFingerPrompt = New System.Windows.Forms.Label
        Me.btnAction = New System.Windows.Forms.Button
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(8, 72)
        Me.btnOK.Size = New System.Drawing.Size(56, 24)
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(8, 40)
        Me.btnCancel.Size = New System.Drawing.Size(56, 24)
        Me.btnCancel.Text = "Cancel"
        '
        'lblFingerDisplay
        '
        Me.lblFingerDisplay.Location = New System.Drawing.Point(80, 8)
        Me.lblFingerDisplay.Size = New System.Drawing.Size(148, 224)
        '
        'cboFinger
        '
        Me.cboFinger.Location = New System.Drawing.Point(112, 240)
        Me.cboFinger.Size = New System.Drawing.Size(120, 22)
        '
        'lblFingerPrompt
        '
        Me.lblFingerPrompt.Location = New System.Drawing.Point(8, 240)
        Me.lblFingerPrompt.Size = New System.Drawing.Size(96, 16)
        Me.lblFingerPrompt.Text = "Finger:"
        '
        'btnAction
        '
        Me.btnAction.Location = New System.Drawing.Point(8, 8)
        Me.btnAction.Size = New System.Drawing.Size(56, 24)
        Me.btnAction.Text = "Freeze"
        '
        'frmFingerImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(234, 272)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblFingerPrompt)
        Me.Controls.Add(Me.cboFinger)
        Me.Controls.Add(Me.btnAction)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblFingerDisplay)
        Me.Menu = Me.mnuMain
        Me.Text = "MV100 Finger Import"

    End Sub

End Class
