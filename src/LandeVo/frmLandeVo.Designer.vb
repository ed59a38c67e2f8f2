<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLandeVo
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
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents btnView As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents lvTransactions As System.Windows.Forms.ListView
    Friend WithEvents TimerInit As System.Windows.Forms.Timer
    Friend WithEvents pStatus As System.Windows.Forms.Panel
    Friend WithEvents pbConnectivity As System.Windows.Forms.PictureBox
    Friend WithEvents bwSubmit As MUGPDABackgroundWorker.clsBackgroundWorker
    Friend WithEvents TimerSubmit As System.Windows.Forms.Timer
    Friend WithEvents lblStatus As System.Windows.Forms.LinkLabel
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents mnuFileSettings As System.Windows.Forms.MenuItem
    Friend WithEvents TimerRefreshListView As System.Windows.Forms.Timer
    Friend WithEvents imgListRISC As System.Windows.Forms.ImageList
    Friend WithEvents mnuFileDelete As System.Windows.Forms.MenuItem
    Friend WithEvents btnRISC As System.Windows.Forms.Button
    Friend WithEvents btnSORWA As System.Windows.Forms.Button
    Friend WithEvents mnuFileTestPrints As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileChangePassword As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileResubmit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileReview As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLandeVo))
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuFileTestPrints = New System.Windows.Forms.MenuItem
        Me.mnuFileDelete = New System.Windows.Forms.MenuItem
        Me.mnuFileSettings = New System.Windows.Forms.MenuItem
        Me.mnuFileChangePassword = New System.Windows.Forms.MenuItem
        Me.mnuFileResubmit = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.btnView = New System.Windows.Forms.Button
        Me.btnNew = New System.Windows.Forms.Button
        Me.lvTransactions = New System.Windows.Forms.ListView
        Me.imgListRISC = New System.Windows.Forms.ImageList
        Me.TimerInit = New System.Windows.Forms.Timer
        Me.pStatus = New System.Windows.Forms.Panel
        Me.lblStatus = New System.Windows.Forms.LinkLabel
        Me.pbConnectivity = New System.Windows.Forms.PictureBox
        Me.TimerSubmit = New System.Windows.Forms.Timer
        Me.bwSubmit = New MUGPDABackgroundWorker.clsBackgroundWorker
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.TimerRefreshListView = New System.Windows.Forms.Timer
        Me.btnRISC = New System.Windows.Forms.Button
        Me.btnSORWA = New System.Windows.Forms.Button
        Me.mnuFileReview = New System.Windows.Forms.MenuItem
        Me.pStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuFile)
        Me.mnuMain.MenuItems.Add(Me.mnuExit)
        '
        'mnuFile
        '
        Me.mnuFile.MenuItems.Add(Me.mnuFileChangePassword)
        Me.mnuFile.MenuItems.Add(Me.mnuFileDelete)
        Me.mnuFile.MenuItems.Add(Me.mnuFileResubmit)
        Me.mnuFile.MenuItems.Add(Me.mnuFileReview)
        Me.mnuFile.MenuItems.Add(Me.mnuFileSettings)
        Me.mnuFile.MenuItems.Add(Me.mnuFileTestPrints)
        Me.mnuFile.Text = "File"
        '
        'mnuFileTestPrints
        '
        Me.mnuFileTestPrints.Text = "Test Prints ..."
        '
        'mnuFileDelete
        '
        Me.mnuFileDelete.Text = "Delete Transaction ..."
        '
        'mnuFileSettings
        '
        Me.mnuFileSettings.Text = "Settings ..."
        '
        'mnuFileChangePassword
        '
        Me.mnuFileChangePassword.Text = "Change Password ..."
        '
        'mnuFileResubmit
        '
        Me.mnuFileResubmit.Text = "Resubmit Transaction"
        '
        'mnuExit
        '
        Me.mnuExit.Text = "Exit"
        '
        'btnView
        '
        Me.btnView.Location = New System.Drawing.Point(121, 196)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(115, 40)
        Me.btnView.TabIndex = 5
        Me.btnView.Text = "View"
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(3, 197)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(115, 40)
        Me.btnNew.TabIndex = 6
        Me.btnNew.Text = "New"
        '
        'lvTransactions
        '
        Me.lvTransactions.Activation = System.Windows.Forms.ItemActivation.TwoClick
        Me.lvTransactions.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lvTransactions.FullRowSelect = True
        Me.lvTransactions.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvTransactions.Location = New System.Drawing.Point(3, 3)
        Me.lvTransactions.Name = "lvTransactions"
        Me.lvTransactions.Size = New System.Drawing.Size(233, 188)
        Me.lvTransactions.SmallImageList = Me.imgListRISC
        Me.lvTransactions.TabIndex = 7
        Me.lvTransactions.View = System.Windows.Forms.View.Details
        '
        'imgListRISC
        '
        Me.imgListRISC.ImageSize = New System.Drawing.Size(30, 30)
        Me.imgListRISC.Images.Clear()
        Me.imgListRISC.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.imgListRISC.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.imgListRISC.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        '
        'pStatus
        '
        Me.pStatus.Controls.Add(Me.lblStatus)
        Me.pStatus.Controls.Add(Me.pbConnectivity)
        Me.pStatus.Location = New System.Drawing.Point(3, 242)
        Me.pStatus.Name = "pStatus"
        Me.pStatus.Size = New System.Drawing.Size(233, 14)
        '
        'lblStatus
        '
        Me.lblStatus.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblStatus.ForeColor = System.Drawing.Color.Black
        Me.lblStatus.Location = New System.Drawing.Point(0, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(110, 14)
        Me.lblStatus.TabIndex = 2
        Me.lblStatus.Text = "Initializing ..."
        '
        'pbConnectivity
        '
        Me.pbConnectivity.Location = New System.Drawing.Point(208, 0)
        Me.pbConnectivity.Name = "pbConnectivity"
        Me.pbConnectivity.Size = New System.Drawing.Size(22, 22)
        '
        'bwSubmit
        '
        Me.bwSubmit.WorkerReportsProgress = False
        Me.bwSubmit.WorkerSupportsCancellation = False
        '
        'btnRISC
        '
        Me.btnRISC.Location = New System.Drawing.Point(158, 122)
        Me.btnRISC.Name = "btnRISC"
        Me.btnRISC.Size = New System.Drawing.Size(75, 40)
        Me.btnRISC.TabIndex = 8
        Me.btnRISC.Text = "RISC"
        Me.btnRISC.Visible = False
        '
        'btnSORWA
        '
        Me.btnSORWA.Location = New System.Drawing.Point(122, 122)
        Me.btnSORWA.Name = "btnSORWA"
        Me.btnSORWA.Size = New System.Drawing.Size(75, 40)
        Me.btnSORWA.TabIndex = 9
        Me.btnSORWA.Text = "SORWA"
        Me.btnSORWA.Visible = False
        '
        'mnuFileReview
        '
        Me.mnuFileReview.Text = "Review Transaction ..."
        '
        'frmLandeVo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnSORWA)
        Me.Controls.Add(Me.btnRISC)
        Me.Controls.Add(Me.pStatus)
        Me.Controls.Add(Me.lvTransactions)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnView)
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Name = "frmLandeVo"
        Me.Text = "PELLETO FL RapidID"
        Me.pStatus.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
