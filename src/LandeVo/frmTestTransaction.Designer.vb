<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmTestTransaction
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents rbFBINOMATCH As System.Windows.Forms.RadioButton
    Friend WithEvents rbRISCNOHITRIDHIT As System.Windows.Forms.RadioButton
    Friend WithEvents rbRISCHITRIDNOHIT As System.Windows.Forms.RadioButton
    Friend WithEvents rbRISCHITRIDHIT As System.Windows.Forms.RadioButton
    Friend WithEvents rbRIDHIT As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents mnuOK As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuOK = New System.Windows.Forms.MenuItem
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.rbFBINOMATCH = New System.Windows.Forms.RadioButton
        Me.rbRISCNOHITRIDHIT = New System.Windows.Forms.RadioButton
        Me.rbRISCHITRIDNOHIT = New System.Windows.Forms.RadioButton
        Me.rbRISCHITRIDHIT = New System.Windows.Forms.RadioButton
        Me.rbRIDHIT = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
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
        'rbFBINOMATCH
        '
        Me.rbFBINOMATCH.Enabled = False
        Me.rbFBINOMATCH.Location = New System.Drawing.Point(23, 193)
        Me.rbFBINOMATCH.Name = "rbFBINOMATCH"
        Me.rbFBINOMATCH.Size = New System.Drawing.Size(214, 24)
        Me.rbFBINOMATCH.TabIndex = 4
        Me.rbFBINOMATCH.Text = "FBI NO MATCH Transaction"
        '
        'rbRISCNOHITRIDHIT
        '
        Me.rbRISCNOHITRIDHIT.Enabled = False
        Me.rbRISCNOHITRIDHIT.Location = New System.Drawing.Point(23, 163)
        Me.rbRISCNOHITRIDHIT.Name = "rbRISCNOHITRIDHIT"
        Me.rbRISCNOHITRIDHIT.Size = New System.Drawing.Size(214, 24)
        Me.rbRISCNOHITRIDHIT.TabIndex = 3
        Me.rbRISCNOHITRIDHIT.Text = "RISC NOHIT RID HIT Transaction"
        '
        'rbRISCHITRIDNOHIT
        '
        Me.rbRISCHITRIDNOHIT.Enabled = False
        Me.rbRISCHITRIDNOHIT.Location = New System.Drawing.Point(23, 133)
        Me.rbRISCHITRIDNOHIT.Name = "rbRISCHITRIDNOHIT"
        Me.rbRISCHITRIDNOHIT.Size = New System.Drawing.Size(214, 24)
        Me.rbRISCHITRIDNOHIT.TabIndex = 2
        Me.rbRISCHITRIDNOHIT.Text = "RISC HIT RID NOHIT Transaction"
        '
        'rbRISCHITRIDHIT
        '
        Me.rbRISCHITRIDHIT.Enabled = False
        Me.rbRISCHITRIDHIT.Location = New System.Drawing.Point(23, 103)
        Me.rbRISCHITRIDHIT.Name = "rbRISCHITRIDHIT"
        Me.rbRISCHITRIDHIT.Size = New System.Drawing.Size(214, 24)
        Me.rbRISCHITRIDHIT.TabIndex = 1
        Me.rbRISCHITRIDHIT.Text = "RISC HIT RID HIT Transaction"
        '
        'rbRIDHIT
        '
        Me.rbRIDHIT.Checked = True
        Me.rbRIDHIT.Location = New System.Drawing.Point(23, 73)
        Me.rbRIDHIT.Name = "rbRIDHIT"
        Me.rbRIDHIT.Size = New System.Drawing.Size(214, 24)
        Me.rbRIDHIT.TabIndex = 0
        Me.rbRIDHIT.Text = "RID HIT Transaction"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(234, 61)
        Me.Label1.Text = "Choose the type of Test Transaction that you want to send:"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(81, 235)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 30)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(162, 235)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 30)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        '
        'frmTestTransaction
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.rbFBINOMATCH)
        Me.Controls.Add(Me.rbRISCNOHITRIDHIT)
        Me.Controls.Add(Me.rbRISCHITRIDNOHIT)
        Me.Controls.Add(Me.rbRISCHITRIDHIT)
        Me.Controls.Add(Me.rbRIDHIT)
        Me.Controls.Add(Me.Label1)
        Me.Menu = Me.mnuMain
        Me.Name = "frmTestTransaction"
        Me.Text = "Test Transaction"
        Me.ResumeLayout(False)

    End Sub

End Class
