<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFingerLookup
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
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuFileSearch = New System.Windows.Forms.MenuItem
        Me.mnuFileChangeServerURL = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.btnExit = New System.Windows.Forms.Button
        Me.btnSearch = New System.Windows.Forms.Button
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.chkTwoFingerSearch = New System.Windows.Forms.CheckBox
        Me.mnuFileChangePassword = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuFile)
        Me.mnuMain.MenuItems.Add(Me.mnuExit)
        '
        'mnuFile
        '
        Me.mnuFile.MenuItems.Add(Me.mnuFileSearch)
        Me.mnuFile.MenuItems.Add(Me.mnuFileChangeServerURL)
        Me.mnuFile.MenuItems.Add(Me.mnuFileChangePassword)
        Me.mnuFile.Text = "File"
        '
        'mnuFileSearch
        '
        Me.mnuFileSearch.Text = "Search ..."
        '
        'mnuFileChangeServerURL
        '
        Me.mnuFileChangeServerURL.Text = "Change Server URL ..."
        '
        'mnuExit
        '
        Me.mnuExit.Text = "Exit"
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(17, 190)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(200, 70)
        Me.btnExit.TabIndex = 7
        Me.btnExit.Text = "Exit"
        Me.btnExit.Visible = False
        '
        'btnSearch
        '
        Me.btnSearch.Enabled = False
        Me.btnSearch.Location = New System.Drawing.Point(17, 64)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(200, 120)
        Me.btnSearch.TabIndex = 8
        Me.btnSearch.Text = "Search"
        Me.btnSearch.Visible = False
        '
        'chkTwoFingerSearch
        '
        Me.chkTwoFingerSearch.Location = New System.Drawing.Point(47, 25)
        Me.chkTwoFingerSearch.Name = "chkTwoFingerSearch"
        Me.chkTwoFingerSearch.Size = New System.Drawing.Size(131, 20)
        Me.chkTwoFingerSearch.TabIndex = 9
        Me.chkTwoFingerSearch.Text = "Two Finger Search"
        Me.chkTwoFingerSearch.Visible = False
        '
        'mnuFileChangePassword
        '
        Me.mnuFileChangePassword.Text = "Change Password ..."
        '
        'frmFingerLookup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(234, 272)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkTwoFingerSearch)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.btnExit)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Name = "frmFingerLookup"
        Me.Text = "Finger Lookup"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents chkTwoFingerSearch As System.Windows.Forms.CheckBox
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSearch As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileChangeServerURL As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileChangePassword As System.Windows.Forms.MenuItem

End Class
