<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMatchData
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
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.txtFBI = New System.Windows.Forms.TextBox
        Me.lblFBI = New System.Windows.Forms.Label
        Me.txtDOC = New System.Windows.Forms.TextBox
        Me.lblDOC = New System.Windows.Forms.Label
        Me.txtSID = New System.Windows.Forms.TextBox
        Me.lblSID = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuOK)
        Me.mnuMain.MenuItems.Add(Me.mnuCancel)
        '
        'mnuOK
        '
        Me.mnuOK.Text = "OK"
        '
        'mnuCancel
        '
        Me.mnuCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(70, 224)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 30)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(151, 224)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 30)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        '
        'txtFBI
        '
        Me.txtFBI.Location = New System.Drawing.Point(12, 170)
        Me.txtFBI.Name = "txtFBI"
        Me.txtFBI.Size = New System.Drawing.Size(193, 21)
        Me.txtFBI.TabIndex = 14
        '
        'lblFBI
        '
        Me.lblFBI.Location = New System.Drawing.Point(12, 147)
        Me.lblFBI.Name = "lblFBI"
        Me.lblFBI.Size = New System.Drawing.Size(99, 20)
        Me.lblFBI.Text = "FBI Number:"
        '
        'txtDOC
        '
        Me.txtDOC.Location = New System.Drawing.Point(12, 112)
        Me.txtDOC.Name = "txtDOC"
        Me.txtDOC.Size = New System.Drawing.Size(193, 21)
        Me.txtDOC.TabIndex = 13
        '
        'lblDOC
        '
        Me.lblDOC.Location = New System.Drawing.Point(12, 89)
        Me.lblDOC.Name = "lblDOC"
        Me.lblDOC.Size = New System.Drawing.Size(96, 20)
        Me.lblDOC.Text = "DC Number:"
        '
        'txtSID
        '
        Me.txtSID.Location = New System.Drawing.Point(12, 54)
        Me.txtSID.Name = "txtSID"
        Me.txtSID.Size = New System.Drawing.Size(193, 21)
        Me.txtSID.TabIndex = 12
        '
        'lblSID
        '
        Me.lblSID.Location = New System.Drawing.Point(12, 31)
        Me.lblSID.Name = "lblSID"
        Me.lblSID.Size = New System.Drawing.Size(133, 20)
        Me.lblSID.Text = "State ID Number:"
        '
        'frmMatchData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtFBI)
        Me.Controls.Add(Me.lblFBI)
        Me.Controls.Add(Me.txtDOC)
        Me.Controls.Add(Me.lblDOC)
        Me.Controls.Add(Me.txtSID)
        Me.Controls.Add(Me.lblSID)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Menu = Me.mnuMain
        Me.Name = "frmMatchData"
        Me.Text = "Match Data"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnuOK As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtFBI As System.Windows.Forms.TextBox
    Friend WithEvents lblFBI As System.Windows.Forms.Label
    Friend WithEvents txtDOC As System.Windows.Forms.TextBox
    Friend WithEvents lblDOC As System.Windows.Forms.Label
    Friend WithEvents txtSID As System.Windows.Forms.TextBox
    Friend WithEvents lblSID As System.Windows.Forms.Label
End Class
