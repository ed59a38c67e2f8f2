<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Me.mnuFileUnregisterDevice = New System.Windows.Forms.MenuItem
        Me.mnuFileChangeServerURL = New System.Windows.Forms.MenuItem
        Me.tcTabs = New System.Windows.Forms.TabControl
        Me.tpSearchOptions = New System.Windows.Forms.TabPage
        Me.cboRFP = New System.Windows.Forms.ComboBox
        Me.lblRFP = New System.Windows.Forms.Label
        Me.rbMatch = New System.Windows.Forms.RadioButton
        Me.rbSearch = New System.Windows.Forms.RadioButton
        Me.tpResponseOptions = New System.Windows.Forms.TabPage
        Me.chkIIICriminalHistoryFull = New System.Windows.Forms.CheckBox
        Me.chkIIIStatusCheck = New System.Windows.Forms.CheckBox
        Me.chkWantsWarrants = New System.Windows.Forms.CheckBox
        Me.chkSIDOnly = New System.Windows.Forms.CheckBox
        Me.chkCriminalHistorySummary = New System.Windows.Forms.CheckBox
        Me.chkCriminalHistoryFull = New System.Windows.Forms.CheckBox
        Me.tpDeviceOptions = New System.Windows.Forms.TabPage
        Me.txtAgencyORI = New System.Windows.Forms.TextBox
        Me.lblAgencyORI = New System.Windows.Forms.Label
        Me.txtFalconUserID = New System.Windows.Forms.TextBox
        Me.lblFalconUserID = New System.Windows.Forms.Label
        Me.txtSerialNumber = New System.Windows.Forms.TextBox
        Me.lblSerialNumber = New System.Windows.Forms.Label
        Me.txtDeviceIdentifier = New System.Windows.Forms.TextBox
        Me.txtDeviceMnemonic = New System.Windows.Forms.TextBox
        Me.txtDeviceORI = New System.Windows.Forms.TextBox
        Me.lblDeviceIdentifier = New System.Windows.Forms.Label
        Me.lblDeviceMnemonic = New System.Windows.Forms.Label
        Me.lblDeviceORI = New System.Windows.Forms.Label
        Me.tpDisplay = New System.Windows.Forms.TabPage
        Me.lblExample = New System.Windows.Forms.Label
        Me.tbFont = New System.Windows.Forms.TrackBar
        Me.lblFontSizePrompt = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.mnuFileVersion = New System.Windows.Forms.MenuItem
        Me.tcTabs.SuspendLayout()
        Me.tpSearchOptions.SuspendLayout()
        Me.tpResponseOptions.SuspendLayout()
        Me.tpDeviceOptions.SuspendLayout()
        Me.tpDisplay.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuFile)
        '
        'mnuFile
        '
        Me.mnuFile.MenuItems.Add(Me.mnuFileChangeServerURL)
        Me.mnuFile.MenuItems.Add(Me.mnuFileUnregisterDevice)
        Me.mnuFile.MenuItems.Add(Me.mnuFileVersion)
        Me.mnuFile.Text = "File"
        '
        'mnuFileUnregisterDevice
        '
        Me.mnuFileUnregisterDevice.Text = "Unregister Device ..."
        '
        'mnuFileChangeServerURL
        '
        Me.mnuFileChangeServerURL.Text = "Change Server URL ..."
        '
        'tcTabs
        '
        Me.tcTabs.Controls.Add(Me.tpSearchOptions)
        Me.tcTabs.Controls.Add(Me.tpResponseOptions)
        Me.tcTabs.Controls.Add(Me.tpDeviceOptions)
        Me.tcTabs.Controls.Add(Me.tpDisplay)
        Me.tcTabs.Location = New System.Drawing.Point(0, 0)
        Me.tcTabs.Name = "tcTabs"
        Me.tcTabs.SelectedIndex = 0
        Me.tcTabs.Size = New System.Drawing.Size(240, 229)
        Me.tcTabs.TabIndex = 31
        '
        'tpSearchOptions
        '
        Me.tpSearchOptions.Controls.Add(Me.cboRFP)
        Me.tpSearchOptions.Controls.Add(Me.lblRFP)
        Me.tpSearchOptions.Controls.Add(Me.rbMatch)
        Me.tpSearchOptions.Controls.Add(Me.rbSearch)
        Me.tpSearchOptions.Location = New System.Drawing.Point(0, 0)
        Me.tpSearchOptions.Name = "tpSearchOptions"
        Me.tpSearchOptions.Size = New System.Drawing.Size(240, 206)
        Me.tpSearchOptions.Text = "Srch Opt."
        '
        'cboRFP
        '
        Me.cboRFP.Location = New System.Drawing.Point(16, 103)
        Me.cboRFP.Name = "cboRFP"
        Me.cboRFP.Size = New System.Drawing.Size(191, 22)
        Me.cboRFP.TabIndex = 30
        '
        'lblRFP
        '
        Me.lblRFP.Location = New System.Drawing.Point(16, 82)
        Me.lblRFP.Name = "lblRFP"
        Me.lblRFP.Size = New System.Drawing.Size(129, 18)
        Me.lblRFP.Text = "Reason Fingerprinted:"
        '
        'rbMatch
        '
        Me.rbMatch.Location = New System.Drawing.Point(135, 36)
        Me.rbMatch.Name = "rbMatch"
        Me.rbMatch.Size = New System.Drawing.Size(61, 26)
        Me.rbMatch.TabIndex = 28
        Me.rbMatch.TabStop = False
        Me.rbMatch.Text = "Match"
        '
        'rbSearch
        '
        Me.rbSearch.Checked = True
        Me.rbSearch.Location = New System.Drawing.Point(29, 36)
        Me.rbSearch.Name = "rbSearch"
        Me.rbSearch.Size = New System.Drawing.Size(71, 26)
        Me.rbSearch.TabIndex = 27
        Me.rbSearch.Text = "Search"
        '
        'tpResponseOptions
        '
        Me.tpResponseOptions.Controls.Add(Me.chkIIICriminalHistoryFull)
        Me.tpResponseOptions.Controls.Add(Me.chkIIIStatusCheck)
        Me.tpResponseOptions.Controls.Add(Me.chkWantsWarrants)
        Me.tpResponseOptions.Controls.Add(Me.chkSIDOnly)
        Me.tpResponseOptions.Controls.Add(Me.chkCriminalHistorySummary)
        Me.tpResponseOptions.Controls.Add(Me.chkCriminalHistoryFull)
        Me.tpResponseOptions.Location = New System.Drawing.Point(0, 0)
        Me.tpResponseOptions.Name = "tpResponseOptions"
        Me.tpResponseOptions.Size = New System.Drawing.Size(240, 206)
        Me.tpResponseOptions.Text = "Rsp Opt."
        '
        'chkIIICriminalHistoryFull
        '
        Me.chkIIICriminalHistoryFull.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular)
        Me.chkIIICriminalHistoryFull.Location = New System.Drawing.Point(24, 160)
        Me.chkIIICriminalHistoryFull.Name = "chkIIICriminalHistoryFull"
        Me.chkIIICriminalHistoryFull.Size = New System.Drawing.Size(198, 21)
        Me.chkIIICriminalHistoryFull.TabIndex = 36
        Me.chkIIICriminalHistoryFull.Text = "III Criminal History (Full)"
        '
        'chkIIIStatusCheck
        '
        Me.chkIIIStatusCheck.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular)
        Me.chkIIIStatusCheck.Location = New System.Drawing.Point(24, 133)
        Me.chkIIIStatusCheck.Name = "chkIIIStatusCheck"
        Me.chkIIIStatusCheck.Size = New System.Drawing.Size(198, 21)
        Me.chkIIIStatusCheck.TabIndex = 35
        Me.chkIIIStatusCheck.Text = "III Status Check"
        '
        'chkWantsWarrants
        '
        Me.chkWantsWarrants.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular)
        Me.chkWantsWarrants.Location = New System.Drawing.Point(24, 106)
        Me.chkWantsWarrants.Name = "chkWantsWarrants"
        Me.chkWantsWarrants.Size = New System.Drawing.Size(198, 21)
        Me.chkWantsWarrants.TabIndex = 34
        Me.chkWantsWarrants.Text = "Wants/Warrants"
        '
        'chkSIDOnly
        '
        Me.chkSIDOnly.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular)
        Me.chkSIDOnly.Location = New System.Drawing.Point(24, 79)
        Me.chkSIDOnly.Name = "chkSIDOnly"
        Me.chkSIDOnly.Size = New System.Drawing.Size(198, 21)
        Me.chkSIDOnly.TabIndex = 33
        Me.chkSIDOnly.Text = "SID Only"
        '
        'chkCriminalHistorySummary
        '
        Me.chkCriminalHistorySummary.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular)
        Me.chkCriminalHistorySummary.Location = New System.Drawing.Point(24, 52)
        Me.chkCriminalHistorySummary.Name = "chkCriminalHistorySummary"
        Me.chkCriminalHistorySummary.Size = New System.Drawing.Size(198, 21)
        Me.chkCriminalHistorySummary.TabIndex = 32
        Me.chkCriminalHistorySummary.Text = "Criminal History (Summary)"
        '
        'chkCriminalHistoryFull
        '
        Me.chkCriminalHistoryFull.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular)
        Me.chkCriminalHistoryFull.Location = New System.Drawing.Point(24, 25)
        Me.chkCriminalHistoryFull.Name = "chkCriminalHistoryFull"
        Me.chkCriminalHistoryFull.Size = New System.Drawing.Size(198, 21)
        Me.chkCriminalHistoryFull.TabIndex = 31
        Me.chkCriminalHistoryFull.Text = "Criminal History (Full)"
        '
        'tpDeviceOptions
        '
        Me.tpDeviceOptions.Controls.Add(Me.txtAgencyORI)
        Me.tpDeviceOptions.Controls.Add(Me.lblAgencyORI)
        Me.tpDeviceOptions.Controls.Add(Me.txtFalconUserID)
        Me.tpDeviceOptions.Controls.Add(Me.lblFalconUserID)
        Me.tpDeviceOptions.Controls.Add(Me.txtSerialNumber)
        Me.tpDeviceOptions.Controls.Add(Me.lblSerialNumber)
        Me.tpDeviceOptions.Controls.Add(Me.txtDeviceIdentifier)
        Me.tpDeviceOptions.Controls.Add(Me.txtDeviceMnemonic)
        Me.tpDeviceOptions.Controls.Add(Me.txtDeviceORI)
        Me.tpDeviceOptions.Controls.Add(Me.lblDeviceIdentifier)
        Me.tpDeviceOptions.Controls.Add(Me.lblDeviceMnemonic)
        Me.tpDeviceOptions.Controls.Add(Me.lblDeviceORI)
        Me.tpDeviceOptions.Location = New System.Drawing.Point(0, 0)
        Me.tpDeviceOptions.Name = "tpDeviceOptions"
        Me.tpDeviceOptions.Size = New System.Drawing.Size(232, 203)
        Me.tpDeviceOptions.Text = "Device Info"
        '
        'txtAgencyORI
        '
        Me.txtAgencyORI.Enabled = False
        Me.txtAgencyORI.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtAgencyORI.Location = New System.Drawing.Point(101, 23)
        Me.txtAgencyORI.MaxLength = 9
        Me.txtAgencyORI.Name = "txtAgencyORI"
        Me.txtAgencyORI.Size = New System.Drawing.Size(129, 21)
        Me.txtAgencyORI.TabIndex = 15
        '
        'lblAgencyORI
        '
        Me.lblAgencyORI.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblAgencyORI.Location = New System.Drawing.Point(12, 26)
        Me.lblAgencyORI.Name = "lblAgencyORI"
        Me.lblAgencyORI.Size = New System.Drawing.Size(83, 16)
        Me.lblAgencyORI.Text = "Agency ORI:"
        '
        'txtFalconUserID
        '
        Me.txtFalconUserID.Enabled = False
        Me.txtFalconUserID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtFalconUserID.Location = New System.Drawing.Point(113, 107)
        Me.txtFalconUserID.MaxLength = 9
        Me.txtFalconUserID.Name = "txtFalconUserID"
        Me.txtFalconUserID.Size = New System.Drawing.Size(117, 21)
        Me.txtFalconUserID.TabIndex = 19
        '
        'lblFalconUserID
        '
        Me.lblFalconUserID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblFalconUserID.Location = New System.Drawing.Point(10, 110)
        Me.lblFalconUserID.Name = "lblFalconUserID"
        Me.lblFalconUserID.Size = New System.Drawing.Size(97, 16)
        Me.lblFalconUserID.Text = "Falcon UserID:"
        '
        'txtSerialNumber
        '
        Me.txtSerialNumber.Enabled = False
        Me.txtSerialNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtSerialNumber.Location = New System.Drawing.Point(101, 135)
        Me.txtSerialNumber.MaxLength = 25
        Me.txtSerialNumber.Name = "txtSerialNumber"
        Me.txtSerialNumber.Size = New System.Drawing.Size(129, 21)
        Me.txtSerialNumber.TabIndex = 21
        '
        'lblSerialNumber
        '
        Me.lblSerialNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblSerialNumber.Location = New System.Drawing.Point(10, 138)
        Me.lblSerialNumber.Name = "lblSerialNumber"
        Me.lblSerialNumber.Size = New System.Drawing.Size(59, 16)
        Me.lblSerialNumber.Text = "Ser. No.:"
        '
        'txtDeviceIdentifier
        '
        Me.txtDeviceIdentifier.Enabled = False
        Me.txtDeviceIdentifier.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtDeviceIdentifier.Location = New System.Drawing.Point(101, 163)
        Me.txtDeviceIdentifier.Name = "txtDeviceIdentifier"
        Me.txtDeviceIdentifier.Size = New System.Drawing.Size(129, 21)
        Me.txtDeviceIdentifier.TabIndex = 23
        '
        'txtDeviceMnemonic
        '
        Me.txtDeviceMnemonic.Enabled = False
        Me.txtDeviceMnemonic.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtDeviceMnemonic.Location = New System.Drawing.Point(101, 79)
        Me.txtDeviceMnemonic.MaxLength = 9
        Me.txtDeviceMnemonic.Name = "txtDeviceMnemonic"
        Me.txtDeviceMnemonic.Size = New System.Drawing.Size(129, 21)
        Me.txtDeviceMnemonic.TabIndex = 18
        '
        'txtDeviceORI
        '
        Me.txtDeviceORI.Enabled = False
        Me.txtDeviceORI.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtDeviceORI.Location = New System.Drawing.Point(101, 51)
        Me.txtDeviceORI.MaxLength = 9
        Me.txtDeviceORI.Name = "txtDeviceORI"
        Me.txtDeviceORI.Size = New System.Drawing.Size(129, 21)
        Me.txtDeviceORI.TabIndex = 16
        '
        'lblDeviceIdentifier
        '
        Me.lblDeviceIdentifier.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblDeviceIdentifier.Location = New System.Drawing.Point(12, 166)
        Me.lblDeviceIdentifier.Name = "lblDeviceIdentifier"
        Me.lblDeviceIdentifier.Size = New System.Drawing.Size(61, 16)
        Me.lblDeviceIdentifier.Text = "Identifier:"
        '
        'lblDeviceMnemonic
        '
        Me.lblDeviceMnemonic.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblDeviceMnemonic.Location = New System.Drawing.Point(12, 82)
        Me.lblDeviceMnemonic.Name = "lblDeviceMnemonic"
        Me.lblDeviceMnemonic.Size = New System.Drawing.Size(73, 16)
        Me.lblDeviceMnemonic.Text = "Mnemonic:"
        '
        'lblDeviceORI
        '
        Me.lblDeviceORI.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblDeviceORI.Location = New System.Drawing.Point(12, 54)
        Me.lblDeviceORI.Name = "lblDeviceORI"
        Me.lblDeviceORI.Size = New System.Drawing.Size(34, 16)
        Me.lblDeviceORI.Text = "ORI:"
        '
        'tpDisplay
        '
        Me.tpDisplay.Controls.Add(Me.lblExample)
        Me.tpDisplay.Controls.Add(Me.tbFont)
        Me.tpDisplay.Controls.Add(Me.lblFontSizePrompt)
        Me.tpDisplay.Location = New System.Drawing.Point(0, 0)
        Me.tpDisplay.Name = "tpDisplay"
        Me.tpDisplay.Size = New System.Drawing.Size(232, 203)
        Me.tpDisplay.Text = "Display"
        '
        'lblExample
        '
        Me.lblExample.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular)
        Me.lblExample.Location = New System.Drawing.Point(18, 119)
        Me.lblExample.Name = "lblExample"
        Me.lblExample.Size = New System.Drawing.Size(203, 47)
        Me.lblExample.Text = "Transactions 11pt."
        '
        'tbFont
        '
        Me.tbFont.LargeChange = 2
        Me.tbFont.Location = New System.Drawing.Point(18, 53)
        Me.tbFont.Maximum = 20
        Me.tbFont.Minimum = 8
        Me.tbFont.Name = "tbFont"
        Me.tbFont.Size = New System.Drawing.Size(203, 42)
        Me.tbFont.TabIndex = 1
        Me.tbFont.Value = 11
        '
        'lblFontSizePrompt
        '
        Me.lblFontSizePrompt.Location = New System.Drawing.Point(18, 20)
        Me.lblFontSizePrompt.Name = "lblFontSizePrompt"
        Me.lblFontSizePrompt.Size = New System.Drawing.Size(100, 20)
        Me.lblFontSizePrompt.Text = "Font Size:"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(122, 235)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(115, 30)
        Me.btnCancel.TabIndex = 33
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(3, 235)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(115, 30)
        Me.btnOK.TabIndex = 32
        Me.btnOK.Text = "OK"
        '
        'mnuFileVersion
        '
        Me.mnuFileVersion.Text = "Version ..."
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.tcTabs)
        Me.Menu = Me.mnuMain
        Me.Name = "frmSettings"
        Me.Text = "Settings"
        Me.tcTabs.ResumeLayout(False)
        Me.tpSearchOptions.ResumeLayout(False)
        Me.tpResponseOptions.ResumeLayout(False)
        Me.tpDeviceOptions.ResumeLayout(False)
        Me.tpDisplay.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tpSearchOptions As System.Windows.Forms.TabPage
    Friend WithEvents tpResponseOptions As System.Windows.Forms.TabPage
    Friend WithEvents tcTabs As System.Windows.Forms.TabControl
    Friend WithEvents chkIIICriminalHistoryFull As System.Windows.Forms.CheckBox
    Friend WithEvents chkIIIStatusCheck As System.Windows.Forms.CheckBox
    Friend WithEvents chkWantsWarrants As System.Windows.Forms.CheckBox
    Friend WithEvents chkSIDOnly As System.Windows.Forms.CheckBox
    Friend WithEvents chkCriminalHistorySummary As System.Windows.Forms.CheckBox
    Friend WithEvents chkCriminalHistoryFull As System.Windows.Forms.CheckBox
    Friend WithEvents cboRFP As System.Windows.Forms.ComboBox
    Friend WithEvents lblRFP As System.Windows.Forms.Label
    Friend WithEvents rbMatch As System.Windows.Forms.RadioButton
    Friend WithEvents rbSearch As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents tpDeviceOptions As System.Windows.Forms.TabPage
    Friend WithEvents txtAgencyORI As System.Windows.Forms.TextBox
    Friend WithEvents lblAgencyORI As System.Windows.Forms.Label
    Friend WithEvents txtFalconUserID As System.Windows.Forms.TextBox
    Friend WithEvents lblFalconUserID As System.Windows.Forms.Label
    Friend WithEvents txtSerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblSerialNumber As System.Windows.Forms.Label
    Friend WithEvents txtDeviceIdentifier As System.Windows.Forms.TextBox
    Friend WithEvents txtDeviceMnemonic As System.Windows.Forms.TextBox
    Friend WithEvents txtDeviceORI As System.Windows.Forms.TextBox
    Friend WithEvents lblDeviceIdentifier As System.Windows.Forms.Label
    Friend WithEvents lblDeviceMnemonic As System.Windows.Forms.Label
    Friend WithEvents lblDeviceORI As System.Windows.Forms.Label
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileUnregisterDevice As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileChangeServerURL As System.Windows.Forms.MenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents tpDisplay As System.Windows.Forms.TabPage
    Friend WithEvents lblFontSizePrompt As System.Windows.Forms.Label
    Friend WithEvents tbFont As System.Windows.Forms.TrackBar
    Friend WithEvents lblExample As System.Windows.Forms.Label
    Friend WithEvents mnuFileVersion As System.Windows.Forms.MenuItem

End Class
