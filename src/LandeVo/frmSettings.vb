' Runs a modal settings dialog in one of two modes. Display edits search/match mode, six check
' flags, the Reason Fingerprinted code and a font size; DisplayForRegistration makes the identity
' fields editable instead. Each entry method copies its arguments into fields and calls
' ShowDialog. The Load handler starts a one-shot timer whose tick runs DisplayInit to fill the
' controls. btnOK_Click validates the controls and writes them back to the fields, and once the
' dialog closes the entry method copies the fields into its ByRef arguments. The two file menu
' actions change files under m_sPath, set the restart flag and then close through the OK handler.
Imports System.IO.Path

Public Class frmSettings
    ''' <summary>
    ''' Joined straight onto the file names in the menu handlers with no separator added, so it must
    ''' already end with one.
    ''' </summary>
    Dim m_sPath As String
    Dim m_sDeviceInfoFileName As String
    Dim m_sServerURLFileName As String
    Dim m_sServerURL As String = ""
    ''' <summary>
    ''' Source of the settings parser and of the parallel RFP code and description lists used to
    ''' fill and read back the form.
    ''' </summary>
    Dim m_oFLRapidID As New clsFLRapidID
    ''' <summary>
    ''' Used only to build the text shown by the version menu item.
    ''' </summary>
    Dim m_FLRapidIDVersion As Integer = 0
    Dim m_sRFPCode As String = ""
    ''' <summary>
    ''' Seven characters. The first is "1" for search or "2" for match, followed by six 0/1 flags in
    ''' the order btnOK_Click appends them. For example, match with only the full history and
    ''' wants/warrants boxes ticked gives "2100100".
    ''' </summary>
    Dim m_sSettings As String = ""
    ''' <summary>
    ''' Same layout as m_sSettings, except that the first character may also be "3" to allow both
    ''' search and match; the flags decide which check boxes are enabled.
    ''' </summary>
    Dim m_sAvailableSettings As String = ""
    ''' <summary>
    ''' Positional flags indexed by RFP code: the character at position N being "1" offers the RFP
    ''' whose code is N.
    ''' </summary>
    Dim m_sAvailableRFPs As String = ""
    Dim m_bRestartNeeded As Boolean = False
    ''' <summary>
    ''' Becomes True only after btnOK_Click passes validation, so closing the window by any other
    ''' route returns False.
    ''' </summary>
    Dim m_bOK As Boolean = False
    Dim m_sLastError As String = ""
    Dim m_sAgencyORI As String = String.Empty
    Dim m_sDeviceORI As String = String.Empty
    Dim m_sDeviceMnemonic As String = String.Empty
    Dim m_sFalconUserID As String = String.Empty
    Dim m_sSerialNumber As String = String.Empty
    Dim m_sDeviceIdentifier As String = String.Empty
    ''' <summary>
    ''' Chooses between the registration layout and the settings layout in both DisplayInit and
    ''' btnOK_Click.
    ''' </summary>
    Dim m_bRegistrationDisplay As Boolean = False
    ''' <summary>
    ''' Fallback size used when the caller's value is outside the trackbar range.
    ''' </summary>
    Dim m_iFontSize As Integer = 11

    Public Sub SetPath(ByVal sPath As String)
        m_sPath = sPath
    End Sub

    Public Sub SetDeviceInfoFileName(ByVal sFileName As String)
        m_sDeviceInfoFileName = sFileName
    End Sub

    Public Sub SetServerURLFileName(ByVal sFileName As String)
        m_sServerURLFileName = sFileName
    End Sub

    Public Sub SetFLRapidIDVersion(ByVal iVersion As Integer)
        m_FLRapidIDVersion = iVersion
    End Sub

    ''' <summary>
    ''' Returns True only when the user confirmed with OK. The ByRef values are written back either
    ''' way, so on cancel the caller gets its own RFP code and settings back unchanged.
    ''' </summary>
    Public Function Display(ByVal sAgencyORI As String, _
                            ByVal sDeviceORI As String, _
                            ByVal sDeviceMnemonic As String, _
                            ByVal sFalconUserID As String, _
                            ByVal sSerialNumber As String, _
                            ByVal sDeviceIdentifier As String, _
                            ByRef sRFPCode As String, _
                            ByRef sSettings As String, _
                            ByVal sAvailableSettings As String, _
                            ByVal sAvailableRFPs As String, _
                            ByRef bRestartNeeded As Boolean, _
                            ByRef iFontSize As Integer) As Boolean

        m_sAgencyORI = sAgencyORI
        m_sDeviceORI = sDeviceORI
        m_sDeviceMnemonic = sDeviceMnemonic
        m_sFalconUserID = sFalconUserID
        m_sSerialNumber = sSerialNumber
        m_sDeviceIdentifier = sDeviceIdentifier

        m_sRFPCode = sRFPCode
        m_sSettings = sSettings
        m_sAvailableSettings = sAvailableSettings
        m_sAvailableRFPs = sAvailableRFPs
        m_iFontSize = iFontSize
        ' An out-of-range size is reset to 11 rather than clamped, so a value of 40 becomes 11.
        ' Assigning it unchecked to tbFont.Value in DisplayInit would throw and fail
        ' initialisation.
        If m_iFontSize < tbFont.Minimum Then
            m_iFontSize = 11
        End If
        If m_iFontSize > tbFont.Maximum Then
            m_iFontSize = 11
        End If

        ' Blocks until the form closes. DisplayInit and the OK handler run while it waits and
        ' leave their results in the fields.
        Me.ShowDialog()

        sRFPCode = m_sRFPCode
        sSettings = m_sSettings
        bRestartNeeded = m_bRestartNeeded
        ' The slider's ValueChanged handler updates this field directly, so a size the user
        ' changed is returned even after Cancel.
        iFontSize = m_iFontSize
        Display = m_bOK
    End Function
    ''' <summary>
    ''' Only the serial number is passed in. The other identity values come from the fields, which
    ''' the OK handler fills, so on cancel the caller receives whatever the fields held (empty
    ''' strings on a fresh form).
    ''' </summary>
    Public Function DisplayForRegistration(ByRef sAgencyORI As String, _
                            ByRef sDeviceORI As String, _
                            ByRef sDeviceMnemonic As String, _
                            ByRef sFalconUserID As String, _
                            ByRef sSerialNumber As String) As Boolean

        m_bRegistrationDisplay = True

        m_sSerialNumber = sSerialNumber

        Me.ShowDialog()

        sAgencyORI = m_sAgencyORI
        sDeviceORI = m_sDeviceORI
        sDeviceMnemonic = m_sDeviceMnemonic
        sFalconUserID = m_sFalconUserID
        sSerialNumber = m_sSerialNumber

        DisplayForRegistration = m_bOK
    End Function

    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Lets Load return first, so DisplayInit runs from the message loop while the form is
        ' showing.
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabled before anything else so initialisation runs once per showing.
        Timer1.Enabled = False

        ' On failure the error is shown and the form stays open with whatever controls were filled
        ' before the failure.
        If Not DisplayInit() = 0 Then
            MsgBox(m_sLastError, , Me.Text)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Returns 0 on success and 1 otherwise. Any runtime error jumps to Err_Handler, which records
    ''' m_sLastError and leaves the result at 1.
    ''' </summary>
    Private Function DisplayInit() As Integer
        DisplayInit = 1
        On Error GoTo Err_Handler

        Dim iRFP As Integer = -1
        Dim iCT As Integer
        Dim iCTStart As Integer

        If m_bRegistrationDisplay Then
            txtAgencyORI.Enabled = True
            txtDeviceORI.Enabled = True
            txtDeviceMnemonic.Enabled = True
            txtFalconUserID.Enabled = True
            txtSerialNumber.Text = m_sSerialNumber
            txtSerialNumber.Enabled = False        'don't let user modify the serial number
            txtDeviceIdentifier.Enabled = False
            ' Opens the third tab, where the identity fields are.
            tcTabs.SelectedIndex = 2
            txtAgencyORI.Focus()
        Else
            txtAgencyORI.Enabled = False
            txtDeviceORI.Enabled = False
            txtDeviceMnemonic.Enabled = False
            txtFalconUserID.Enabled = False
            txtSerialNumber.Enabled = False
            txtDeviceIdentifier.Enabled = False

            txtAgencyORI.Text = m_sAgencyORI
            txtDeviceORI.Text = m_sDeviceORI
            txtDeviceMnemonic.Text = m_sDeviceMnemonic
            txtFalconUserID.Text = m_sFalconUserID
            txtSerialNumber.Text = m_sSerialNumber
            txtDeviceIdentifier.Text = m_sDeviceIdentifier

            ' A missing or unknown mode character, including an empty settings string, aborts
            ' initialisation before the flags and RFP list are loaded.
            If Mid(m_sSettings, 1, 1) = "1" Then
                rbSearch.Checked = True
                rbMatch.Checked = False
            ElseIf Mid(m_sSettings, 1, 1) = "2" Then
                rbSearch.Checked = False
                rbMatch.Checked = True
            Else
                m_sLastError = "Invalid Settings passed to Settings form (Search/Match)."
                Exit Function
            End If

            ' Each flag is read from the saved settings at its fixed index, the same order
            ' btnOK_Click writes.
            chkCriminalHistoryFull.Checked = m_oFLRapidID.ParseSettings(m_sSettings, clsFLRapidID.iSettingsIndex_CriminalHistoryFull)
            chkCriminalHistorySummary.Checked = m_oFLRapidID.ParseSettings(m_sSettings, clsFLRapidID.iSettingsIndex_CriminalHistorySummary)
            chkSIDOnly.Checked = m_oFLRapidID.ParseSettings(m_sSettings, clsFLRapidID.iSettingsIndex_SIDOnly)
            chkWantsWarrants.Checked = m_oFLRapidID.ParseSettings(m_sSettings, clsFLRapidID.iSettingsIndex_WantsWarrants)
            chkIIIStatusCheck.Checked = m_oFLRapidID.ParseSettings(m_sSettings, clsFLRapidID.iSettingsIndex_IIIStatusCheck)
            chkIIICriminalHistoryFull.Checked = m_oFLRapidID.ParseSettings(m_sSettings, clsFLRapidID.iSettingsIndex_IIICriminalHistoryFull)

            ' The allowed mode overrides the saved one: "1" forces search, "2" forces match, "3"
            ' keeps the saved choice with both enabled, and any other value leaves the radio
            ' buttons' enabled state as it was.
            If Mid(m_sAvailableSettings, 1, 1) = "1" Then
                rbSearch.Enabled = True
                rbMatch.Enabled = False
                rbSearch.Checked = True
                rbMatch.Checked = False
            ElseIf Mid(m_sAvailableSettings, 1, 1) = "2" Then
                rbSearch.Enabled = False
                rbMatch.Enabled = True
                rbSearch.Checked = False
                rbMatch.Checked = True
            ElseIf Mid(m_sAvailableSettings, 1, 1) = "3" Then
                rbSearch.Enabled = True
                rbMatch.Enabled = True
            End If
            ' The same index parsed from the allowed string decides whether each box can be
            ' changed.
            chkCriminalHistoryFull.Enabled = m_oFLRapidID.ParseSettings(m_sAvailableSettings, clsFLRapidID.iSettingsIndex_CriminalHistoryFull)
            chkCriminalHistorySummary.Enabled = m_oFLRapidID.ParseSettings(m_sAvailableSettings, clsFLRapidID.iSettingsIndex_CriminalHistorySummary)
            chkSIDOnly.Enabled = m_oFLRapidID.ParseSettings(m_sAvailableSettings, clsFLRapidID.iSettingsIndex_SIDOnly)
            chkWantsWarrants.Enabled = m_oFLRapidID.ParseSettings(m_sAvailableSettings, clsFLRapidID.iSettingsIndex_WantsWarrants)
            chkIIIStatusCheck.Enabled = m_oFLRapidID.ParseSettings(m_sAvailableSettings, clsFLRapidID.iSettingsIndex_IIIStatusCheck)
            chkIIICriminalHistoryFull.Enabled = m_oFLRapidID.ParseSettings(m_sAvailableSettings, clsFLRapidID.iSettingsIndex_IIICriminalHistoryFull)

            'enforce logic tree assigned enabled (greying out) to settings
            chkCriminalHistoryFull.Checked = chkCriminalHistoryFull.Checked And chkCriminalHistoryFull.Enabled
            chkCriminalHistorySummary.Checked = chkCriminalHistorySummary.Checked And chkCriminalHistorySummary.Enabled
            chkSIDOnly.Checked = chkSIDOnly.Checked And chkSIDOnly.Enabled
            chkWantsWarrants.Checked = chkWantsWarrants.Checked And chkWantsWarrants.Enabled
            chkIIIStatusCheck.Checked = chkIIIStatusCheck.Checked And chkIIIStatusCheck.Enabled
            chkIIICriminalHistoryFull.Checked = chkIIICriminalHistoryFull.Checked And chkIIICriminalHistoryFull.Enabled

            ' Walks the description list and reads the code list at the same index, skipping
            ' entries where either is empty. The code is used as a character position in
            ' m_sAvailableRFPs; for example, code "3" is offered only if the third character is
            ' "1".
            cboRFP.Items.Clear()
            iCTStart = LBound(m_oFLRapidID.GetRFPDescriptionList)
            For iCT = iCTStart To UBound(m_oFLRapidID.GetRFPDescriptionList)
                If Not m_oFLRapidID.GetRFPDescriptionList(iCT) = "" And Not m_oFLRapidID.GetRFPCodeList(iCT) = "" Then
                    If Mid(m_sAvailableRFPs, m_oFLRapidID.GetRFPCodeList(iCT), 1) = "1" Then
                        cboRFP.Items.Add(m_oFLRapidID.GetRFPDescriptionList(iCT))
                        If m_oFLRapidID.GetRFPCodeList(iCT) = m_sRFPCode Then
                            ' The position is found by description text, so with duplicate
                            ' descriptions this is the first matching item.
                            iRFP = cboRFP.Items.IndexOf(m_oFLRapidID.GetRFPDescriptionList(iCT))
                        End If
                    End If
                End If
            Next

            ' If the saved code is not offered, "Other" is selected. If "Other" is not listed
            ' either, IndexOf gives -1, nothing is selected, and OK will refuse to close.
            If iRFP >= 0 Then
                cboRFP.SelectedIndex = iRFP
            Else
                cboRFP.SelectedIndex = cboRFP.Items.IndexOf("Other")
            End If

            ' Setting Value raises ValueChanged, which updates the preview, but the event does not
            ' fire when the value equals the designer value, so the preview is also set here.
            tbFont.Value = m_iFontSize
            lblExample.Font = New System.Drawing.Font(lblExample.Font.Name, _
                                                       tbFont.Value, _
                                                       System.Drawing.FontStyle.Regular)
            lblExample.Text = "Transactions " & m_iFontSize.ToString & "pt."
        End If

        DisplayInit = 0
        Exit Function            'no error

Err_Handler:                     'handle error
        m_sLastError = "Error (" & Me.GetType.ToString & ".DisplayInit): " & Err.Number & " - " & Err.Description

    End Function

    ''' <summary>
    ''' Only Yes continues; No and Cancel just return. The server URL file is deleted and the
    ''' restart flag set before btnOK_Click runs. If that validation fails, the form stays open with
    ''' the file already gone.
    ''' </summary>
    Private Sub mnuFileChangeServerURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileChangeServerURL.Click
        On Error GoTo Err_Handler

        Dim iRet As MsgBoxResult
        Dim sFileName As String = ""

        iRet = MsgBox("Are you sure you want to update the Server URL for this Rapid ID Edge Device?", MsgBoxStyle.YesNoCancel, Me.Text)

        If iRet = MsgBoxResult.Yes Then
            sFileName = m_sPath & m_sServerURLFileName

            If IO.File.Exists(sFileName) Then
                IO.File.Delete(sFileName)
            End If

            m_bRestartNeeded = True
            MsgBox("Device Settings Updated." & vbCrLf & vbCrLf & "The application will now close.  Re-open the application to finish updating the device settings.", , Me.Text)
            ' Reuses the OK path so the current choices are saved and the dialog returns True.
            Call btnOK_Click(sender, e)
        Else
            Exit Sub
        End If

        Exit Sub

Err_Handler:                     'handle error
        MsgBox("Error (" & Me.GetType.ToString & ".btnChangeServerURL): " & Err.Number & " - " & Err.Description, , Me.Text)
    End Sub

    ''' <summary>
    ''' Needs three confirmations. At the second prompt Cancel reports the cancellation, while No
    ''' falls through and does nothing.
    ''' </summary>
    Private Sub mnuFileUnregisterDevice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileUnregisterDevice.Click
        On Error GoTo Err_Handler

        Dim iRet As MsgBoxResult
        Dim sFileName As String = ""

        iRet = MsgBox("Do you want to unregister this Rapid ID Edge Device?", MsgBoxStyle.YesNoCancel, Me.Text)

        If iRet = MsgBoxResult.Yes Then
            iRet = MsgBox("Unregistering this Edge Device will render this Edge Device unable to submit transactions to the Rapid ID server until it is reregistered.  Are you sure?", MsgBoxStyle.YesNoCancel, "Are You Sure?")
            If iRet = MsgBoxResult.Cancel Then
                MsgBox("Action cancelled.", , Me.Text)
                Exit Sub
            ElseIf iRet = MsgBoxResult.Yes Then
                iRet = MsgBox("Are you really sure you want to unregister this Edge Device?", MsgBoxStyle.YesNo, "Are You Sure?")
                If iRet = MsgBoxResult.No Then
                    MsgBox("Action cancelled.", , Me.Text)
                    Exit Sub
                ElseIf iRet = MsgBoxResult.Yes Then
                    sFileName = m_sPath & m_sDeviceInfoFileName
                    If IO.File.Exists(sFileName) Then
                        ' Any earlier ".unreg" copy is removed first because File.Move throws when
                        ' the target exists.
                        If IO.File.Exists(sFileName & ".unreg") Then
                            IO.File.Delete(sFileName & ".unreg")
                        End If
                        ' The device info file is renamed rather than deleted, so its contents
                        ' remain beside it.
                        IO.File.Move(sFileName, sFileName & ".unreg")
                    End If
                    m_bRestartNeeded = True
                    MsgBox("Device Settings Updated." & vbCrLf & vbCrLf & "The application will now close.  Re-open the application to finish updating the device settings.", , Me.Text)
                    Call btnOK_Click(sender, e)
                End If
            End If
        Else
            Exit Sub
        End If

        Exit Sub

Err_Handler:                     'handle error
        MsgBox("Error (" & Me.GetType.ToString & ".btnUnregister): " & Err.Number & " - " & Err.Description, , Me.Text)
    End Sub

    ''' <summary>
    ''' In registration mode it validates the identity boxes and copies them to the fields.
    ''' Otherwise it rebuilds the RFP code and settings string from the controls. Any failed check
    ''' shows a message and returns with the form open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If m_bRegistrationDisplay Then
            If String.IsNullOrEmpty(Trim(txtAgencyORI.Text)) Then
                MsgBox("You must enter an Agency ORI to register this Edge device.", , Me.Text)
                txtAgencyORI.Focus()
                Exit Sub
            End If

            ' The length check uses trimmed text but the saved value is the untrimmed upper-cased
            ' text, so " ABC123456 " passes and keeps its spaces.
            If Len(Trim(txtAgencyORI.Text)) <> 9 Then
                MsgBox("Invalid Agency ORI (9 characters minimum; 9 characters maximum).", , Me.Text)
                txtAgencyORI.Focus()
                Exit Sub
            End If
            txtAgencyORI.Text = UCase(txtAgencyORI.Text)

            If String.IsNullOrEmpty(Trim(txtDeviceORI.Text)) Then
                MsgBox("You must enter a Device ORI to register this Edge device.", , Me.Text)
                txtDeviceORI.Focus()
                Exit Sub
            End If

            If Len(Trim(txtDeviceORI.Text)) <> 9 Then
                MsgBox("Invalid Device ORI (9 characters minimum; 9 characters maximum).", , Me.Text)
                txtDeviceORI.Focus()
                Exit Sub
            End If
            txtDeviceORI.Text = UCase(txtDeviceORI.Text)

            If String.IsNullOrEmpty(Trim(txtDeviceMnemonic.Text)) Then
                MsgBox("You must enter a Device Mnemonic to register this Edge device.", , Me.Text)
                txtDeviceMnemonic.Focus()
                Exit Sub
            End If

            If Len(Trim(txtDeviceMnemonic.Text)) <> 9 Then
                MsgBox("Invalid Device Mnemonic (9 characters minimum; 9 characters maximum).", , Me.Text)
                txtDeviceMnemonic.Focus()
                Exit Sub
            End If
            txtDeviceMnemonic.Text = UCase(txtDeviceMnemonic.Text)

            ' An empty user ID is allowed and saved as "Unknown"; otherwise at most 20 trimmed
            ' characters are accepted.
            If String.IsNullOrEmpty(Trim(txtFalconUserID.Text)) Then
                txtFalconUserID.Text = "Unknown"
            Else
                If Len(Trim(txtFalconUserID.Text)) > 20 Then
                    MsgBox("Invalid Falcon UserID (20 characters maximum).", , Me.Text)
                    txtFalconUserID.Focus()
                    Exit Sub
                End If
            End If

            ' The serial box is disabled in this mode, so this tests the value passed to
            ' DisplayForRegistration.
            If String.IsNullOrEmpty(Trim(txtSerialNumber.Text)) Then
                MsgBox("You must enter the BlueCheck device serial number to register this Edge device; the serial number should be located on the back of the BlueCheck device (ex. BC01234).", , Me.Text)
                txtSerialNumber.Focus()
                Exit Sub
            End If

            m_sAgencyORI = txtAgencyORI.Text
            m_sDeviceORI = txtDeviceORI.Text
            m_sDeviceMnemonic = txtDeviceMnemonic.Text
            m_sFalconUserID = txtFalconUserID.Text
            m_sSerialNumber = txtSerialNumber.Text
        Else
            If cboRFP.SelectedIndex < 0 Then
                MsgBox("You must select a Reason Fingerprinted.", , Me.Text)
                cboRFP.Focus()
                Exit Sub
            End If
            ' Maps the chosen description back to its code through its index in the description
            ' list, relying on the two lists staying aligned.
            m_sRFPCode = m_oFLRapidID.GetRFPCodeList(Array.IndexOf(m_oFLRapidID.GetRFPDescriptionList, cboRFP.Text))

            ' Characters are appended in the same index order DisplayInit parses, so the string
            ' round-trips through ParseSettings.
            If rbSearch.Checked Then
                m_sSettings = "1"
            ElseIf rbMatch.Checked Then
                m_sSettings = "2"
            Else
                MsgBox("You must select either Search or Match.", , Me.Text)
                Exit Sub
            End If
            If chkCriminalHistoryFull.Checked Then
                m_sSettings = m_sSettings & "1"
            Else
                m_sSettings = m_sSettings & "0"
            End If
            If chkCriminalHistorySummary.Checked Then
                m_sSettings = m_sSettings & "1"
            Else
                m_sSettings = m_sSettings & "0"
            End If
            If chkSIDOnly.Checked Then
                m_sSettings = m_sSettings & "1"
            Else
                m_sSettings = m_sSettings & "0"
            End If
            If chkWantsWarrants.Checked Then
                m_sSettings = m_sSettings & "1"
            Else
                m_sSettings = m_sSettings & "0"
            End If
            If chkIIIStatusCheck.Checked Then
                m_sSettings = m_sSettings & "1"
            Else
                m_sSettings = m_sSettings & "0"
            End If
            If chkIIICriminalHistoryFull.Checked Then
                m_sSettings = m_sSettings & "1"
            Else
                m_sSettings = m_sSettings & "0"
            End If
        End If

        ' The only place that sets a successful result.
        m_bOK = True
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Both entry methods then return False, though their ByRef arguments are still written.
        m_bOK = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Keeps m_iFontSize in step with the slider and redraws the preview label at that point size.
    ''' </summary>
    Private Sub tbFont_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbFont.ValueChanged
        m_iFontSize = tbFont.Value
        lblExample.Font = New System.Drawing.Font(lblExample.Font.Name, _
                                                   tbFont.Value, _
                                                   System.Drawing.FontStyle.Regular)
        lblExample.Text = "Transactions " & m_iFontSize.ToString & "pt."
    End Sub

    Private Sub mnuFileVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileVersion.Click
        ' Shows the number given to SetFLRapidIDVersion, or 0 if it was never called.
        MsgBox("FL RapidID Version " & m_FLRapidIDVersion, , Me.Text)
    End Sub
End Class
