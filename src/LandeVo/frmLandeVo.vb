Imports System.IO

Public Class frmLandeVo

#Region " Public Entry Point "

    ''' <summary>
    ''' Entry point. It runs the message loop on the project's default instance of this form
    ''' (My.Forms.frmLandeVo), so the Load handler, the timers and the menu handlers below all act
    ''' on that one instance.
    ''' </summary>
    Public Shared Sub Main()
        System.Net.ServicePointManager.CertificatePolicy = New TrustAllCertificatePolicy()
        Application.Run(My.Forms.frmLandeVo)
    End Sub ' Main

#End Region ' Public Entry Point

#Region " Member Variables "

    '------------------------------------------------------------------------------------
    ' Member Variables
    '------------------------------------------------------------------------------------
    Private m_sPath As String = System.IO.Path.GetDirectoryName( _
                            System.Reflection.Assembly.GetExecutingAssembly().Location) _
                            & "\"
    ''' <summary>
    ''' Passed as the first argument of every HandleRequest call to the remote server: logon,
    ''' registration, submit, review, password change, review descriptions and user settings.
    ''' </summary>
    Private m_iClientVersion As Integer = 1
    ''' <summary>
    ''' Folder for the fingerprint and front-image files, under m_sPath, which is the executable's
    ''' folder with a trailing backslash. DisplayInit creates it if missing, btnNew_Click and
    ''' SendOneRecordLl write into it, and CleanImages deletes any file in it that no row names.
    ''' </summary>
    Private m_sImagesPath As String = m_sPath & "images\RapidID\"
    ''' <summary>
    ''' Full path of the running executable; it is handed to PrepForUpdate when an update is being
    ''' prepared.
    ''' </summary>
    Private m_sExecutable As String = System.Reflection.Assembly.GetExecutingAssembly().Location

    ' Updating
    Private m_bUpdater As Boolean = False
    ''' <summary>
    ''' DisplayInit sets this True right after ReadSettings, even when that call fails, because
    ''' defaults are applied at that point. mnuExit_Click saves settings only when this is True,
    ''' m_bUpdater (above) is False and the device is registered.
    ''' </summary>
    Private m_bSettingsRead As Boolean = False ' An exit before the settings were read saves none
    ''' <summary>
    ''' Update-service URL. DisplayInit derives it from the uppercased server URL by replacing
    ''' MUGREMOTESERVICE.ASMX with /MU/MU.asmx. While it is empty, CheckForMobileUpdates returns
    ''' without doing anything.
    ''' </summary>
    Private m_sMUURL As String = ""
    ''' <summary>
    ''' Application name passed to CheckForUpdates. The version file that ReadFLRapidIDVersionFile
    ''' reads has the same base name.
    ''' </summary>
    Private Const m_sMUAppName As String = "MUGPDAWkst"

    ' FIO
    Private m_FLRapidIDVersion As Integer = 0
    ''' <summary>
    ''' FIO service URL, derived the same way as m_sMUURL but with /FIO/FIO.asmx. ReadServerSettings
    ''' only runs when IsURLAvailable accepts this URL.
    ''' </summary>
    Private m_sFIOURL As String = ""
    ''' <summary>
    ''' Name of the configuration file that ReadServerSettings looks up on the FIO service. If this
    ''' name is empty, that function returns success without reading anything.
    ''' </summary>
    Private m_sFIOServerCfgFileName As String = "FLRapidIDServerSettings.ini"

    ' Device
    Private m_sMachineName As String = ""
    ''' <summary>
    ''' The machine name and device ID come from clsDevice at start, and DisplayInit stops if either
    ''' is empty. The device ID is also sent to the update check and prefills the serial number
    ''' during registration.
    ''' </summary>
    Private m_sDeviceId As String = ""

    ' FLRapidID Object
    Private m_oFLRapidID As New clsFLRapidID()

    ' XML DB
    Private m_oDB As MUGPDAXMLDB.clsMUGPDAXMLDB

    ' Remote Server
    Private m_sPriority As String = "2"
    Private m_sDAI As String = "FL0370100"
    ''' <summary>
    ''' Sent as element 7 of the registration request.
    ''' </summary>
    Private m_sDeviceType As String = "003"
    ''' <summary>
    ''' Remote service URL. It is read from ServerURL.info or typed in at start. Its trimmed value
    ''' sets the remote server object and the connectivity-check target, and after a successful
    ''' logon it is written back to the file.
    ''' </summary>
    Private m_sServerURL As String = String.Empty
    ''' <summary>
    ''' Prefix for the registry page. btnSORWA_Click appends the record's SID to it and opens the
    ''' result. It stays empty unless SOPSURL.info holds a 'SOPS URL' key.
    ''' </summary>
    Private m_sSexOffenderURL As String = String.Empty
    ''' <summary>
    ''' Handed to the XML DB as MaxRecords before Init.
    ''' </summary>
    Private m_lMaxLocalRecords As Long = 10
    ''' <summary>
    ''' Comma-separated list. IsResponseNoHitMessage trims and uppercases each entry and compares it
    ''' with the whole trimmed, uppercased Message, so the spaces after the commas do not matter.
    ''' </summary>
    Private m_sPossibleNoHitResponses As String = "NO HIT, NO_HIT, NO RECORD, NO_RECORD"
    ''' <summary>
    ''' Review description given to new hits. It also serves as a Status value: DoRecordDisplayLl
    ''' turns a 'Complete' status into 'Needs Review' when the review description equals this
    ''' string. DoReviewRecord refuses to save a review that is still set to it.
    ''' </summary>
    Private m_sDefaultHITReviewDescription As String = "Needs Review"
    ''' <summary>
    ''' Review description that HandleInitialReviewSet sets when the Message is on the no-hit list.
    ''' </summary>
    Private m_sNoHITReviewDescription As String = "No Match"
    ''' <summary>
    ''' Review description for ambiguous, error and test responses. DoReviewRecord also accepts
    ''' records carrying this description, alongside hit descriptions.
    ''' </summary>
    Private m_sOtherReviewDescription As String = "Other"
    ''' <summary>
    ''' RFP code chosen for the user. ReadUserSettingsFromServer uses it as a 1-based position into
    ''' m_sAvailableRFPs. PlaceControls and UpdateControls use it to decide whether the RISC and
    ''' SORWA buttons show.
    ''' </summary>
    Private m_sRFPCode As String = ""

    ' Transaction Tab
    Private m_sSettings As String = ""
    ''' <summary>
    ''' m_sSettings (above) holds one character per setting, in this order: SearchOrMatch,
    ''' CriminalHistoryFull, CriminalHistorySummary, SIDOnly, WantsWarrants, IIIStatusCheck,
    ''' IIICriminalHistoryFull. This is the order SaveSettings writes them. In this string, position
    ''' 1 is '1' or '2' to force that value, or '3' to keep the user's choice. A '0' at any later
    ''' position forces that setting to '0'.
    ''' </summary>
    Private m_sAvailableSettings As String = ""
    ''' <summary>
    ''' One character per RFP code position. A '0' at the position of the current RFP code makes
    ''' ReadUserSettingsFromServer fall back to the default RFP.
    ''' </summary>
    Private m_sAvailableRFPs As String = ""

    ' Transaction Tab - Review Description
    Private m_oReviewDescriptions() As clsReviewDescription
    ''' <summary>
    ''' Number of filled entries in m_oReviewDescriptions. RetrieveReviewDescriptions sets it
    ''' together with the array, and both are passed to the review form.
    ''' </summary>
    Private m_lNumReviewDescriptions As Integer = 0
    Private m_sLastSelectedReviewTCN As String = String.Empty

    ' Setup
    Private m_sServerFinger1 As String = "RI"
    ''' <summary>
    ''' Fingers offered first on the two capture screens; the first is on the line above.
    ''' ReadServerSettings resets them to RI and RM, then replaces them with the Finger1 and Finger2
    ''' keys of the server configuration when present. Finger2 is only read when Finger1 is set.
    ''' </summary>
    Private m_sServerFinger2 As String = "RM"

    ' Remote Server
    Private m_oRemoteServer As MUGRemoteServer.MUGRemoteService
    ''' <summary>
    ''' User ID returned by the LoginEx call. It is placed first in every later request: settings,
    ''' registration, submit, review and password change.
    ''' </summary>
    Private m_sU_ID As String = String.Empty

    ' User Logon
    Private m_sUserName As String = String.Empty
    ''' <summary>
    ''' Credentials from the logon dialog; the user name is on the line above. DoPasswordChange
    ''' replaces the password with the confirmed new one after a successful change.
    ''' </summary>
    Private m_sPassword As String = String.Empty
    ''' <summary>
    ''' Counts failed LoginEx calls. DisplayInit resets it to 0, and DoLogon gives up on the third
    ''' failure.
    ''' </summary>
    Private m_iLogonAttempts As Integer = 0
    ''' <summary>
    ''' Returned by the server at logon. The forced or offered password change at start-up only runs
    ''' when this is True.
    ''' </summary>
    Private m_bAllowPasswordChange As Boolean = False

    ' RapidID Unit Registration
    Private m_sOperatorSSN As String = String.Empty
    ''' <summary>
    ''' Registration values loaded by ReadDeviceInfo and edited through frmSettings. SaveDeviceInfo
    ''' keeps the file only when agency ORI, device ORI, mnemonic, serial number and identifier are
    ''' all non-blank.
    ''' </summary>
    Private m_sAgencyORI As String = String.Empty
    Private m_sDeviceORI As String = String.Empty
    Private m_sDeviceMnemonic As String = String.Empty
    Private m_sFalconUserID As String = String.Empty
    Private m_sSerialNumber As String = String.Empty
    ''' <summary>
    ''' Identifier assigned by the server at registration. IsDeviceRegistered is True exactly when
    ''' this is non-empty, which gates submitting, the main buttons and saving settings.
    ''' </summary>
    Private m_sDeviceIdentifier As String = String.Empty

    ' Files
    Private m_sDeviceInfoFileName As String = "DeviceRegistration.info"
    Private m_sServerURLFileName As String = "ServerURL.info"
    Private m_sSexOffenderURLFileName As String = "SOPSURL.info"
    Private m_sSettingsFileName As String = "Settings.info"
    Private m_sDBFileName As String = "XMLDB_FLRapidID.xml"
    Private m_sDBSchemaFileName As String = "XMLDBSchema_FLRapidID.xml"

    ' Add-Ins
    Private m_oMUGPDADisplayStatus As MUGPDADisplayStatus.clsMUGPDADisplayStatus
    ''' <summary>
    ''' Hardware helper. Its GetHardware string picks the capture button text and the registration
    ''' prompt, of which only MC75 is accepted, and it is sent with each submit.
    ''' </summary>
    Private m_oDevice As New MUGPDAClass.clsDevice()
    Private m_oImportUI As MUGPDAImportUI.clsImportUI
    ''' <summary>
    ''' Tracks whether m_oImportUI has been created, so InitImportUI creates it only once per
    ''' capture. DeInitImportUI clears both the object and this flag.
    ''' </summary>
    Private m_bImportUIInited As Boolean = False

    ' Error handling
    Private m_sLastError As String = ""
    ''' <summary>
    ''' Set when logon was cancelled or failed three times. Those paths have already shown their own
    ''' message, so TimerInit_Tick does not show m_sLastError a second time.
    ''' </summary>
    Private m_bLogonError As Boolean = False

    ' Submit Vars
    Private m_bSubmitUpdate As Boolean = False
    ' Held by the submit job while it runs and by each UI action on the records, the last error or
    ' the displayed key, so that the two never work on them at once.
    Private m_oSubmitLock As New Object
    ''' <summary>
    ''' m_sLastErrorSubmit is a copy of m_sLastError taken inside the submit job, shown by the
    ''' completion handler when the job reports failure. m_bSubmitUpdate is set by PollForSends
    ''' whenever a send was attempted. It tells the completion handler to save the DB, refill the
    ''' list and poll again after 100 ms.
    ''' </summary>
    Private m_sLastErrorSubmit As String = ""
    ''' <summary>
    ''' True while the status label shows an error in red. Clicking the label then shows the text,
    ''' and OK clears it.
    ''' </summary>
    Private m_bStatusError As Boolean = False

    ' Finger limiting/capture frontview, if FLRapidID is using it
    Private m_bLimitFingers As Boolean = False
    ''' <summary>
    ''' Fingers the capture screen may offer. DisplayInit always turns limiting on with the four
    ''' fingers RI, RM, LI and LM, whatever the settings say.
    ''' </summary>
    Private m_sLimitedFingers() As String
    Private m_iNumLimitedFingers As Integer = 0
    Private m_bCaptureFrontView As Boolean

    ' Fingerprint Quality
    Private m_bFPQualityCheck As Boolean = False
    ''' <summary>
    ''' A value of -1 means no value. ReadServerSettings resets both to -1 and only takes a number
    ''' from the server file, and WriteFPConfig writes them as they are.
    ''' </summary>
    Private m_iFPQualityThreshold As Integer = -1
    Private m_iFPQualityMinutiaePoints As Integer = -1
    ''' <summary>
    ''' Written to m_sPath by WriteFPConfig before each capture.
    ''' </summary>
    Private Const m_sFPConfigFileName As String = "FPConfig.cfg"

    ' Test records
    Private m_bTestRecord As Boolean
    ''' <summary>
    ''' The test finger codes and image file names come from frmTestTransaction.
    ''' mnuFileTestPrints_Click prefixes the file names with m_sPath. When m_bTestRecord is set,
    ''' btnNew_Click reads these files instead of capturing.
    ''' </summary>
    Private m_sTestFinger1 As String = ""
    Private m_sTestFinger2 As String = ""
    Private m_sTestFingerFileName1 As String = ""
    Private m_sTestFingerFileName2 As String = ""

    ' TimerSubmit
    Private m_lPollInterval As Long = 30000      '==> 30 seconds... used to poll for sending records

    ' Display Details
    Private m_sDisplayedRecordKey As String = ""

    ' Cellular Connectivity check - on the screen
    Friend WithEvents m_oConnectivityCheck As New clsBWConnectivityCheck()
    ''' <summary>
    ''' Set by a double-click on the connectivity icon, so that the next WorkComplete shows the
    ''' status when there is no connectivity; it is then cleared.
    ''' </summary>
    Private m_bConnectivityForceCheck As Boolean = False

#End Region ' Member Variables

#Region " Delegates "

    ''' <summary>
    ''' Lets UpdateStatusLabel re-post itself onto the label's thread.
    ''' </summary>
    Private Delegate Sub UpdateStatusLabelDelegate(ByVal sText As String)

#End Region ' Delegates

#Region "Update Controls"
    ' ##################################################################################
    ' Update Controls
    ' ##################################################################################

    Private Sub UpdateStatusLabel(ByVal sText As String)
        ' PollForSends calls this from the submit job, off the UI thread. BeginInvoke queues the
        ' update on the label's thread and returns without waiting, so the worker never blocks on
        ' the UI.
        If Me.lblStatus.InvokeRequired Then
            Dim oDelegate As New UpdateStatusLabelDelegate(AddressOf UpdateStatusLabel)
            Dim args() As Object = {sText}
            Me.lblStatus.BeginInvoke(oDelegate, args)
        Else
            Me.lblStatus.Text = sText
        End If
    End Sub

#End Region ' Update Controls

#Region " Form Events "

    '------------------------------------------------------------------------------------
    ' Form Events - mnuExit_Click
    '------------------------------------------------------------------------------------
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        ' DisableButtons also disables mnuExit, so this handler returns at once while another
        ' action is running. Callers that exit after an error call EnableButtons first so the exit
        ' goes through.
        If Not Me.mnuExit.Enabled Then Exit Sub

        ' Polling and connectivity checks stop first, so no new submit job starts during shutdown.
        Me.TimerSubmit.Enabled = False
        Me.m_oConnectivityCheck.Disabled = True
        ' Settings are saved only for a registered device, only when no updater was launched, and
        ' only once DisplayInit has read them. This keeps an early exit from writing default
        ' values over the file.
        If Me.IsDeviceRegistered() And Not m_bUpdater And m_bSettingsRead Then Me.SaveSettings()

        ' Taking the submit lock waits for a running submit job to finish before the DB is saved
        ' and released.
        SyncLock Me.m_oSubmitLock
            If Not Me.m_oDB Is Nothing Then
                ' A failed save is shown, but the exit continues.
                If Not Me.m_oDB.SaveXMLDB() = 0 Then
                    MsgBox(Me.m_oDB.LastError(), , Me.Text)
                End If
                Me.m_oDB.Uninit()
            End If
        End SyncLock

        ' DeInit the MUGPDAImportUI Add-In (remove the form)
        Me.DeInitImportUI()

        Me.Close()
        ' Close and then Application.Exit end the message loop started in Main.
        Application.Exit()
    End Sub ' mnuExit_Click

    '------------------------------------------------------------------------------------
    ' Form Events - OnDispose
    '------------------------------------------------------------------------------------
    Private Sub frmLandeVo_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        ' Releases the DB object and drops the reference when the form is disposed.
        If Not Me.m_oDB Is Nothing Then
            Me.m_oDB.Uninit()
            Me.m_oDB = Nothing
        End If
    End Sub ' OnDispose

    '------------------------------------------------------------------------------------
    ' Form Triggers - OnLoad - initialize the form - and give the UI time to appear
    '------------------------------------------------------------------------------------
    Private Sub frmLandeVo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load
        ' Give UI time to appear
        TimerInit.Interval = 10
        ' Start-up runs from TimerInit_Tick 10 ms later, so the form can paint before the logon
        ' and network steps block the thread.
        TimerInit.Enabled = True
    End Sub ' frmLandeVo_Load
#End Region ' Form Events

#Region " Display Init "
    '-----------------------------------------------------------------------------------
    ' Initialize the form
    '-----------------------------------------------------------------------------------
    Private Sub TimerInit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerInit.Tick
        On Error GoTo ErrorHandler
        ' The timer is one-shot: it is disabled before anything else so it cannot tick again while
        ' the long start-up runs.
        Me.TimerInit.Enabled = False
        ' The buttons stay disabled for the whole start-up, so the user cannot act on a
        ' half-initialised form.
        Me.DisableButtons()
        Dim bExitApp As Boolean = False

        ' Display Status
        Me.m_oMUGPDADisplayStatus = New MUGPDADisplayStatus.clsMUGPDADisplayStatus()
        Me.m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, "Initializing")

        ' On failure, m_sLastError holds the reason. It is not shown when m_bLogonError is set,
        ' because the logon path already showed its own message.
        If Not Me.DisplayInit(bExitApp) = 0 Then
            Me.m_oMUGPDADisplayStatus.HideStatus()
            If Me.m_bLogonError = False Then
                MsgBox(Me.m_sLastError, , Me.Text)
            End If
            ' The buttons are re-enabled before exiting because mnuExit_Click does nothing while
            ' mnuExit is disabled. Without this step the application would stay open after a
            ' failed start.
            Me.EnableButtons()
            Me.mnuExit_Click(New Object(), New System.EventArgs())
            Exit Sub
        End If
        Me.m_oMUGPDADisplayStatus.HideStatus()
        Me.EnableButtons()

        ' Exit App because of a new update
        If bExitApp Then
            ' Log the app out (end the execution of MUGMobile.asmx)
            Me.mnuExit_Click(New Object(), New System.EventArgs())
            Exit Sub
        End If
        Exit Sub

ErrorHandler:
        ' Any runtime error during start-up is reported and then ends the application.
        Me.m_oMUGPDADisplayStatus.HideStatus()
        MsgBox(Me.Name & ".Load): " & Err.Number & " - " & Err.Description, MsgBoxStyle.Exclamation)
        Me.mnuExit_Click(New Object(), New System.EventArgs())
        Exit Sub
    End Sub ' TimerInit_Tick

    '------------------------------------------------------------------------------------
    ' Initialize the display
    '------------------------------------------------------------------------------------
    Private Function DisplayInit(ByRef bExitApp As Boolean) As Integer
        ' Runs the start-up steps in a fixed order: device details, stored registration and server
        ' URL, logon, update check, server settings, password change, review descriptions, local
        ' DB, user settings, submit timer, and registration of a new device. Later steps rely on
        ' earlier ones: the remote server object must exist before DoLogon, and m_sU_ID from the
        ' logon goes into every later request. Returns 0 on success, or 1 with m_sLastError set.
        ' bExitApp comes back True when an updater was started.
        Const iRetFailed As Integer = 1
        On Error GoTo ErrorHandler

        Dim sTempStr As String = ""
        Dim bRegisterDevice As Boolean = False
        Dim sExpiredDaysWarningMsg As String = ""
        Dim bExpired As Boolean = False
        Dim bExpiredDaysWarning As Boolean = False
        Dim bPasswordChangeOfFirstLogin As Boolean = False
        Dim bPasswordChanged As Boolean = False

        ' Layout runs first, so status text and dialogs appear over a placed form. m_sRFPCode is
        ' not read yet at this point; UpdateControls calls PlaceControls again once it is.
        Me.PlaceControls()

        ' Initializing
        Me.lblStatus.ForeColor = System.Drawing.Color.Black()
        Me.UpdateStatusLabel("Initializing ...")

        ' On a BEU or DSVIISC device, change the text on the capture button
        Dim iRetFromFunc As Integer
        ' On these two hardware types only the capture button's caption changes.
        If m_oDevice.GetHardware() = "BEU" Then
            Me.btnNew.Text = "Capture (F1)"
        ElseIf m_oDevice.GetHardware() = "DSVIISC" Then
            Me.btnNew.Text = "Capture (F1)"
        End If

        ' GETTING THE DEVICE DETAILS
        ' -----------------------------------------------------------------------------------
        ' Machine Name
        iRetFromFunc = Me.m_oDevice.GetDeviceName(Me.m_sMachineName)
        If iRetFromFunc <> 0 Then
            Me.m_sLastError = Me.m_oDevice.LastError()
            Return iRetFailed
        End If

        ' Device ID
        iRetFromFunc = Me.m_oDevice.GetDeviceId(Me.m_sDeviceId)
        If iRetFromFunc <> 0 Then
            Me.m_sLastError = Me.m_oDevice.LastError()
            Return iRetFailed
        End If

        ' An empty name or ID is refused even when the device calls report success.
        If Me.m_sMachineName = "" Then
            Me.m_sLastError = "Blank MachineName retrieved on device."
            Return iRetFailed
        End If

        If Me.m_sDeviceId = "" Then
            Me.m_sLastError = "Blank DeviceId retrieved on device."
            Return iRetFailed
        End If

        ' GETTING THE SERVER URL
        ' -----------------------------------------------------------------------------------
        ' Read the Device Info file
        iRetFromFunc = Me.ReadDeviceInfo()
        ' ReadDeviceInfo must run before the URL prompt check below, because IsDeviceRegistered
        ' depends on the identifier it loads.
        If iRetFromFunc <> 0 Then
            Return iRetFailed
        End If

        ' Getting the Server URL
        Me.m_sServerURL = ""
        Dim bServerURLInfoFileExists As Boolean = False
        iRetFromFunc = Me.ReadServerURLInfo(bServerURLInfoFileExists)
        If iRetFromFunc <> 0 Then
            Return iRetFailed
        End If
        ' The URL is asked for whenever the file is missing or the device is not registered yet. A
        ' URL already read from the file is offered as the default text, so an unregistered device
        ' can correct it before registering.
        If Not bServerURLInfoFileExists Or Not Me.IsDeviceRegistered() Then
            Dim sServerURL As String = ""
            If Trim(Me.m_sServerURL) = "" Then
                sServerURL = ""
            Else
                sServerURL = Me.m_sServerURL
            End If
            ' Prompt for the Server URL
            Me.m_sServerURL = InputBox("Enter the Server URL for the BrideLor Rapid ID Device Manager Server:" & vbNewLine & vbNewLine & "* The Server URL has been provided to your agency's Rapid ID administrator.", Me.Text, sServerURL)
            ' InputBox returns an empty string on Cancel, which ends start-up.
            If m_sServerURL = "" Then
                Me.m_sLastError = "Action cancelled."
                Return iRetFailed
            End If
            If UCase(m_sServerURL) = "WALLY" Then
                m_sServerURL = "https://dwrapid.calnenex.com/MUGRemoteServer/MUGRemoteService.asmx"
            End If
        End If
        ' Trimmed here because a typed URL may carry spaces; a URL from the file was already
        ' trimmed when it was read.
        Me.m_sServerURL = Trim(Me.m_sServerURL)
        If Me.m_sServerURL = "" Then
            Me.m_sLastError = "No Server URL in configuration."
            Return iRetFailed
        End If

        ' Getting Sex Offender Registry Import URL
        iRetFromFunc = Me.ReadSexOffenderURLInfo(bServerURLInfoFileExists)
        If iRetFromFunc <> 0 Then
            Return iRetFailed
        End If

        ' Create Images Directory
        If Not Directory.Exists(Me.m_sImagesPath) Then Directory.CreateDirectory(Me.m_sImagesPath)
        Me.UpdateStatusLabel("")

        ' Init Cellular Connectivity object
        Me.m_oConnectivityCheck.AlwaysAvailableUrl = Me.m_sServerURL
        Me.m_oConnectivityCheck.UpdateInterval = Me.m_lPollInterval

        ' Init the Remote Server object
        If Me.m_oRemoteServer Is Nothing Then
            ' The proxy is created once. A Timeout of -1 means no time limit on calls, so long
            ' SubmitAndWait calls made by the submit job are not cut off by the client.
            Me.m_oRemoteServer = New MUGRemoteServer.MUGRemoteService()
            Me.m_oRemoteServer.Url = Me.m_sServerURL
            Me.m_oRemoteServer.Timeout = -1
        End If

        ' DO THE LOGON AND SAVE THE SERVER URL IN FILE
        Me.m_iLogonAttempts = 0
        ' The attempt counter is reset just before DoLogon, which counts failures across its own
        ' recursive retries and gives up at three.
        iRetFromFunc = Me.DoLogon(bExpired, bExpiredDaysWarning, sExpiredDaysWarningMsg)
        If iRetFromFunc <> 0 Then Return iRetFailed
        ' The URL is saved only after a successful logon, so a mistyped URL that cannot log on is
        ' never stored.
        iRetFromFunc = Me.SaveServerURLInfo()
        If iRetFromFunc <> 0 Then
            Me.m_sLastError = "Error saving Server URL info: " & vbNewLine & vbNewLine & Me.m_sLastError
            Return iRetFailed
        End If

        ' CHECK FOR SOFTWARE UPDATES
        Me.UpdateStatusLabel("Checking for Updates ...")
        ' Worked example: a server URL ending in /Remote/MUGRemoteService.asmx becomes the whole
        ' URL in upper case, ending in /REMOTE//MU/MU.asmx. If the service name is not in the URL,
        ' the result is just the uppercased URL.
        Me.m_sMUURL = Replace(UCase(Me.m_sServerURL), "MUGREMOTESERVICE.ASMX", "/MU/MU.asmx")
        ' A failed update check is only shown as information; start-up continues.
        iRetFromFunc = Me.CheckForMobileUpdates(bExitApp)
        If iRetFromFunc <> 0 Then
            MsgBox(Me.m_sLastError, MsgBoxStyle.Information, Me.Text)
        End If
        ' An updater was launched, so DisplayInit returns here with success and TimerInit_Tick
        ' then exits the application.
        If bExitApp Then Return 0
        Me.UpdateStatusLabel("")

        ' GETTING FORM/FIO SETTINGS FROM UPDATE SERVER
        Me.m_sFIOURL = Replace(UCase(Me.m_sServerURL), "MUGREMOTESERVICE.ASMX", "/FIO/FIO.asmx")
        ' Server settings are optional. They are only read when the FIO URL answers, and a read
        ' failure is shown but not fatal; the finger and quality defaults from the field
        ' initialisers then stay.
        If Me.IsURLAvailable(Me.m_sFIOURL) Then
            iRetFromFunc = Me.ReadServerSettings()
            If iRetFromFunc <> 0 Then
                MsgBox(Me.m_sLastError, MsgBoxStyle.Information, Me.Text)
            End If
        End If

        ' PASSWORD RESET
        If bExpired Then
            ' An expired password forces the change dialog, while an expiry warning only offers
            ' it.
            MsgBox("Your password has expired.  You must change it now to continue.", , Me.Text)
            bPasswordChangeOfFirstLogin = True
        ElseIf bExpiredDaysWarning Then
            Select Case MsgBox(sExpiredDaysWarningMsg & "  Do you want to change it now?", MsgBoxStyle.YesNo, Me.Text)
                Case MsgBoxResult.Yes
                    bPasswordChangeOfFirstLogin = True
            End Select
        End If
        ' No change dialog appears unless the server allowed password changes at logon, even when
        ' the password has expired.
        If Me.m_bAllowPasswordChange = True And bPasswordChangeOfFirstLogin = True Then
            iRetFromFunc = Me.DoPasswordChange(bPasswordChanged)
            If Not iRetFromFunc = 0 Then
                Return iRetFailed
            ElseIf bPasswordChanged Then
                MsgBox("Password successfully changed!", , Me.Text)
            ElseIf Not bPasswordChanged Then
                ' Cancelling the change dialog is fatal only when the password had expired; a
                ' declined or cancelled warning lets start-up carry on.
                If bExpired = True Then
                    Me.m_sLastError = "Your password has expired."
                    Return iRetFailed
                End If
            End If
        End If

        ' GET THE REVIEW DESCRIPTIONS, LIKE HITS AND ARRESTS
        iRetFromFunc = Me.RetrieveReviewDescriptions()
        ' Fills m_oReviewDescriptions, which IsReviewDescriptionHit and the review form rely on; a
        ' failure here stops start-up.
        If iRetFromFunc <> 0 Then Return iRetFailed

        ' READ THE RAPID ID VERSION FILE
        iRetFromFunc = Me.ReadFLRapidIDVersionFile(Me.m_FLRapidIDVersion)
        If iRetFromFunc <> 0 Then Return iRetFailed

        ' INIT THE XML DB STRING
        Me.m_oDB = New MUGPDAXMLDB.clsMUGPDAXMLDB()
        ' The DB add-in is configured before Init with the folder, the schema and data file names,
        ' and the row limit.
        Me.m_oDB.Path = Me.m_sPath
        Me.m_oDB.SchemaFileName = Me.m_sDBSchemaFileName
        Me.m_oDB.DBFileName = Me.m_sDBFileName
        Me.m_oDB.MaxRecords = Me.m_lMaxLocalRecords
        iRetFromFunc = Me.m_oDB.Init()
        If Not iRetFromFunc = 0 Then
            Me.m_oDB.Uninit()
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetFailed
        End If

        ' FILL LISTVIEW OF TRANSACTIONS
        iRetFromFunc = Me.m_oDB.FillListView(Me.lvTransactions)
        ' The list view is filled once here. Later refreshes go through DoRefreshListView or the
        ' submit completion handler.
        If Not iRetFromFunc = 0 Then
            Me.m_oDB.Uninit()
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetFailed
        End If

        ' READ SETTINGS (FROM SERVER)
        iRetFromFunc = Me.ReadSettings()
        Me.m_bSettingsRead = True ' From here on an exit saves them
        ' A settings failure is not fatal: the default RFP and settings from clsFLRapidID are used
        ' instead.
        If iRetFromFunc <> 0 Then
            ' Just default the values
            Me.m_sRFPCode = clsFLRapidID.sDEFAULTRFP
            Me.m_sSettings = clsFLRapidID.sDEFAULTSETTINGS
        End If

        ' FORCE THESE VALUES FOR NOW
        Me.m_bCaptureFrontView = False
        Me.m_bLimitFingers = True
        Me.m_iNumLimitedFingers = 4
        ReDim Me.m_sLimitedFingers(Me.m_iNumLimitedFingers - 1)
        Me.m_sLimitedFingers(0) = "RI"
        Me.m_sLimitedFingers(1) = "RM"
        Me.m_sLimitedFingers(2) = "LI"
        Me.m_sLimitedFingers(3) = "LM"

        ' INIT THE SUBMIT TIMER
        Me.TimerSubmit.Interval = Me.m_lPollInterval
        ' Polling starts only after the DB is open, because the submit job reads it on every tick.
        Me.TimerSubmit.Enabled = True

        ' UpdateControls enables or disables the main buttons by registration and lays out the RFP
        ' buttons; UpdateSubmitStatus then shows the pending count.
        Me.UpdateControls()
        Me.UpdateSubmitStatus()

        ' Registration runs only for an unregistered device, and only after logon, because the
        ' request carries m_sU_ID.
        If Me.IsDeviceRegistered = False Then

            ' Success message for registering the device
            Select Case m_oDevice.GetHardware()
                ' Only MC75 hardware can register; any other hardware type ends start-up with an
                ' error naming the type.
                Case "MC75"
                    sTempStr = "Enter your Agency ORI, Device ORI, Device Mnemonic, and Falcon UserID (if known), then click the OK button to register this Edge device with the state's Rapid ID Server."
                Case Else
                    Me.m_sLastError = "Unhandled scanner type (DisplayInit): " & m_oDevice.GetHardware()
                    Return iRetFailed
            End Select

            ' Ask the user to register the device
            If MsgBox(sTempStr, MsgBoxStyle.OkCancel, Me.Text) <> MsgBoxResult.Ok Then
                Me.m_sLastError = "The device must be registered with the state's Rapid ID Server before being used."
                Return iRetFailed
            End If
            Me.m_sSerialNumber = Me.m_sDeviceId ' Add serial number for later insertion into form; prefill it with the device ID number

            ' frmSettings collects the ORIs, mnemonic, user ID and serial number by reference. A
            ' False return means the user backed out, which ends start-up.
            Dim oFormSettings As New frmSettings()
            oFormSettings.SetPath(Me.m_sPath)
            oFormSettings.SetDeviceInfoFileName(Me.m_sDeviceInfoFileName)
            oFormSettings.SetServerURLFileName(Me.m_sServerURLFileName)
            bRegisterDevice = oFormSettings.DisplayForRegistration(Me.m_sAgencyORI, Me.m_sDeviceORI, Me.m_sDeviceMnemonic, Me.m_sFalconUserID, Me.m_sSerialNumber)
            If bRegisterDevice = False Then
                Me.m_sLastError = "The device must be registered with the state's Rapid ID Server before being used."
                Return iRetFailed
            End If

            ' Make sure we have connectivity before registering
            If Not Me.m_oConnectivityCheck.Connectivity Then
                ' Registration needs the server to be reachable, as reported by the connectivity
                ' check's latest result.
                Me.m_sLastError = "Connectivity is not present with the state Rapid ID server; please ensure network connectivity is present before registering." & vbNewLine & vbNewLine & Me.m_sServerURL
                Return iRetFailed
            End If

            ' Add the User ID variable into the array and call the Register Device method in the Web Service
            Dim oRegisterRequestData(8) As Object
            ' The request array is passed both ways. Elements 0 to 7 carry the request, and the
            ' device identifier assigned by the server is read back from element 8, which goes out
            ' empty.
            oRegisterRequestData(0) = Me.m_sU_ID
            oRegisterRequestData(1) = Trim(Me.m_sAgencyORI)
            oRegisterRequestData(2) = Trim(Me.m_sDeviceORI)
            oRegisterRequestData(3) = Trim(Me.m_sDeviceMnemonic)
            oRegisterRequestData(4) = Me.m_oDevice.GetHardware()
            oRegisterRequestData(5) = Trim(Me.m_sSerialNumber)
            oRegisterRequestData(6) = Trim(Me.m_sFalconUserID)
            oRegisterRequestData(7) = Me.m_sDeviceType
            oRegisterRequestData(8) = String.Empty ' Device Identifier...
            Me.m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, "Registering Device")
            iRetFromFunc = Me.m_oRemoteServer.HandleRequest(Me.m_iClientVersion, _
                "MUGRemoteServerHandlerFLRapidID.clsMUGRemoteServerHandlerFLRapidID", _
                "RegisterDeviceVersion300", oRegisterRequestData, Me.m_sLastError)
            Me.m_oMUGPDADisplayStatus.HideStatus()
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = "Device Registration failed: " & vbNewLine & vbNewLine & Me.m_sLastError
                Return iRetFailed
            End If
            ' A blank identifier counts as a failed registration, because IsDeviceRegistered
            ' treats an empty identifier as unregistered.
            If String.IsNullOrEmpty(Trim(CStr(oRegisterRequestData(8)))) Then
                Me.m_sLastError = "Device Registration failed: " & vbNewLine & vbNewLine & "A blank Device Identifier was returned."
                Return iRetFailed
            End If
            Me.m_sDeviceIdentifier = Trim(CStr(oRegisterRequestData(8)))
            ' The URL and device files are both saved now, so the next start reads the device as
            ' registered with this URL and does not prompt again.
            iRetFromFunc = Me.SaveServerURLInfo()
            If iRetFromFunc <> 0 Then
                Me.m_sLastError = "Error saving Server URL info: " & vbNewLine & vbNewLine & Me.m_sLastError
                Return iRetFailed
            End If
            iRetFromFunc = Me.SaveDeviceInfo()
            If iRetFromFunc <> 0 Then
                Me.m_sLastError = "Error saving Device Registration info: " & vbNewLine & vbNewLine & Me.m_sLastError
                Return iRetFailed
            End If
            Me.UpdateControls()
            Me.UpdateSubmitStatus()
            Me.mnuFileSettings.Enabled = True
            MsgBox("Device Registration succeeded!" & vbNewLine & vbNewLine & "Please select your settings on the next screen.", MsgBoxStyle.Information, Me.Text)

            ' Send the user directly to the settings page
            Me.mnuFileSettings_Click(Nothing, Nothing)
        End If

        ' CLEAN THE IMAGES DIRECTORY
        SyncLock Me.m_oSubmitLock
            ' CleanImages searches the DB once per image file. It runs under the submit lock
            ' because the submit timer is already running and its job also uses the DB.
            iRetFromFunc = Me.CleanImages()
        End SyncLock
        If Not iRetFromFunc = 0 Then
            Return iRetFailed
        End If

        Me.UpdateStatusLabel("")
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".DisplayInit): " & _
                                    Err.Number & " - " & Err.Description
        Return iRetFailed
    End Function ' DisplayInit

    ' **************************************************************************************
    ' Check whether a URL is available
    ' **************************************************************************************
    Private Function IsURLAvailable(ByVal sURL As String) As Boolean
        ' Returns True for any response that arrives without an exception. Two WebException texts
        ' also count as available: a 500 error or a closed connection means the service exists but
        ' refused the plain GET. Any other failure, for example a message containing "(404) Not
        ' Found", returns False.
        Dim bRet As Boolean = False

        Try
            ' Create a new 'HttpWebRequest' Object to the mentioned URL.
            Dim oRequest As System.Net.HttpWebRequest = _
            DirectCast(System.Net.WebRequest.Create(sURL), System.Net.HttpWebRequest)

            Dim oResponse As System.Net.HttpWebResponse = DirectCast(oRequest.GetResponse(), System.Net.HttpWebResponse)
            ' If the status is OK, URL is good to go
            If System.Net.HttpStatusCode.OK = oResponse.StatusCode Then
                oResponse.Close()
                Return True
            End If
            bRet = True

        Catch ex As System.Net.WebException
            ' If the call gives a (500) Internal Server error (even though GET works through the browser), an error will return; assume that there is a FIO
            If InStr(ex.Message, "(500) Internal Server Error") > 0 Then
                bRet = True
            ElseIf InStr(ex.Message, "underlying connection was closed") > 0 Then
                bRet = True
            Else
                bRet = False
            End If
        Catch ex As Exception
            bRet = False
        End Try

        Return bRet
    End Function ' IsURLAvailable

    ' **************************************************************************************
    ' Read the server settings file from the FIO server
    ' **************************************************************************************
    Private Function ReadServerSettings() As Integer
        ' Downloads the configuration file from the FIO service and saves it as a temp file,
        ' because clsConfigData loads from a path. It then reads the quality and finger keys. It
        ' returns 0 without reading when there is no URL, no file name or no such file on the
        ' server, leaving the defaults set just below.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim oFIO As New MUGPDAWebFIO.clsMUGPDAWebFIO()
        Dim bFileExists As Boolean = False
        Dim oFileContents() As Byte
        Dim sTempFileName As String = Me.m_sPath & Me.m_sSettingsFileName & ".temp"
        Dim oConfigData As New MUGPDAClass.clsConfigData()
        Dim sKey As String
        Dim sValue As String

        ' ---------------------------------------------------------------------
        ' Read the form settings file from the FIO server
        Me.m_bFPQualityCheck = False
        ' Defaults are restored first, so a missing file or key never leaves values behind from an
        ' earlier read.
        Me.m_iFPQualityThreshold = -1
        Me.m_iFPQualityMinutiaePoints = -1
        Me.m_sServerFinger1 = "RI"
        Me.m_sServerFinger2 = "RM"
        If Me.m_sFIOURL = "" Or Me.m_sFIOServerCfgFileName = "" Then Return 0 ' Success, but no file
        oFIO.URL = Me.m_sFIOURL
        iRetFromFunc = oFIO.FileExists(True, Me.m_sFIOServerCfgFileName, bFileExists)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = oFIO.LastError()
            Return iRetError
        End If
        If bFileExists = False Then Return 0 ' Success, but no file

        iRetFromFunc = oFIO.ReadFile(True, Me.m_sFIOServerCfgFileName, oFileContents)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = oFIO.LastError()
            Return iRetError
        End If
        ' The temp name appends .temp to Settings.info, so writing it never overwrites the user
        ' settings file.
        iRetFromFunc = Me.WriteFile(sTempFileName, oFileContents)
        If Not iRetFromFunc = 0 Then
            Return iRetError
        End If
        iRetFromFunc = oConfigData.LoadDataFromFileLl(sTempFileName)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = "Error reading settings file: " & oConfigData.GetConfigLastError()
            Return iRetError
        End If
        sKey = "FP Quality Check"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then sValue = "FALSE" ' If this setting does not exist, quality check will not occur by default
        ' Only the text TRUE, in any letter case, enables the check; any other text leaves it off.
        Me.m_bFPQualityCheck = (UCase(sValue) = "TRUE")
        sKey = "FP Quality Threshold"
        sValue = Trim(oConfigData.GetValue(sKey))
        ' A missing or non-numeric value falls back to -1. IsNumeric also accepts decimals, which
        ' CInt then rounds to even: 12.5 becomes 12 and 13.5 becomes 14.
        If sValue = "Key not found!" Or sValue = "" Or Not IsNumeric(sValue) Then
            Me.m_iFPQualityThreshold = -1
        Else
            Me.m_iFPQualityThreshold = CInt(sValue)
        End If
        sKey = "FP Quality Minutiae Points"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Or Not IsNumeric(sValue) Then
            Me.m_iFPQualityMinutiaePoints = -1
        Else
            Me.m_iFPQualityMinutiaePoints = CInt(sValue)
        End If
        sKey = "Finger1"
        sValue = Trim(oConfigData.GetValue(sKey))
        ' Finger2 is read only when Finger1 is present, so a file that holds only Finger2 keeps
        ' both defaults.
        If Not sValue = "Key not found!" And Not sValue = "" Then
            Me.m_sServerFinger1 = sValue
            sKey = "Finger2"
            sValue = Trim(oConfigData.GetValue(sKey))
            If Not sValue = "Key not found!" And Not sValue = "" Then
                Me.m_sServerFinger2 = sValue
            End If
        End If
        File.Delete(sTempFileName)
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".ReadServerSettings): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' ReadServerSettings

    ' **************************************************************************************
    ' Read the FLRapidID Version file
    ' **************************************************************************************
    Private Function ReadFLRapidIDVersionFile(ByRef iVersion As Integer) As Integer
        ' Reads MUGPDAWkst.ver from m_sPath as a whole number. A missing file means version 1.
        ' Text that CInt cannot convert raises an error, which the handler turns into a failure
        ' with m_sLastError set.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim sFilePath As String = m_sPath & "MUGPDAWkst.ver"
        Dim sContents As String = String.Empty

        iRetFromFunc = 0
        If Not File.Exists(sFilePath) Then
            iVersion = 1
            Return 0 ' Success, but no file
        End If
        iRetFromFunc = Me.ReadFile(sFilePath, sContents)
        If Not iRetFromFunc = 0 Then Return iRetError
        iVersion = CInt(sContents)
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".ReadFLRapidIDVersionFile): " & _
                                    Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' ReadFLRapidIDVersionFile

    ' **************************************************************************************
    ' Check for mobile updates (software update)
    ' **************************************************************************************
    Private Function CheckForMobileUpdates(ByRef bExitApp As Boolean) As Integer
        ' Walks the update steps and returns success at each point where there is nothing to do:
        ' no URL, unreachable service, no file received, the user declines, or nothing needs
        ' installing. Only after two confirmations does it start the pre-install program and set
        ' bExitApp and m_bUpdater.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim oMU As New MUGPDAWebMU.clsMUGPDAWebMU()
        Dim bNeedsUpdating As Boolean = False
        Dim sPreInstallExecutable As String = ""
        Dim iRetFromFunc As Integer
        Dim iFileReceived As Integer = 0
        Dim iRetDialog As MsgBoxResult

        ' ---------------------------------------------------------------------
        ' Checks to see if there are updates available, prompts the user if
        ' so.
        If Me.m_sMUURL = "" Then Return 0 ' Success, but nothing to do

        ' An unreachable update service is not treated as an error.
        If Not Me.IsURLAvailable(Me.m_sMUURL) Then Return 0

        oMU.URL = Me.m_sMUURL
        ' An iFileReceived of 0 means there is nothing to offer, and the function returns success
        ' below.
        iRetFromFunc = oMU.CheckForUpdates(Me.m_sPath, Me.m_sDeviceId, m_sMUAppName, iFileReceived)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = oMU.LastError()
            Return iRetError
        End If
        If iFileReceived = 0 Then Return 0 ' Success, but nothing to do

        ' Prompt the user to see if they want to download updates
        iRetDialog = MsgBox("There are updates available at the server.  Would you like to update your " & Me.m_oDevice.GetHardware() & " device now?", MsgBoxStyle.YesNo, "Updates Available")
        If Not iRetDialog = MsgBoxResult.Yes Then Return 0 ' Success, but nothing to do

        Me.m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, "Preparing for update")

        ' View...initialize...see if it's ready
        iRetFromFunc = oMU.PrepForUpdate(Me.m_sExecutable, bNeedsUpdating, sPreInstallExecutable)
        ' The two outputs decide what follows: bNeedsUpdating gates the install prompt, and
        ' sPreInstallExecutable is the program that is started.
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = oMU.LastError()
            Return iRetError
        End If

        ' Updates need installing
        If bNeedsUpdating Then
            Me.m_oMUGPDADisplayStatus.HideStatus()
            iRetDialog = MsgBox("The application will now close to do the updates.  After the updates finish, this application will restart.", MsgBoxStyle.OkCancel, "Install Updates")

            ' Check the return value from the message box (OK or Cancel)
            If Not iRetDialog = MsgBoxResult.Ok Then
                MsgBox("Updates cancelled.", , Me.Text)
                Return 0
            End If

            ' Start up the updater application
            Me.m_bUpdater = True
            bExitApp = True
            System.Diagnostics.Process.Start(sPreInstallExecutable, "")
        End If
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".CheckForUpdates): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' CheckForMobileUpdates

    ' **************************************************************************************
    ' Do the logon display
    ' **************************************************************************************
    Private Function DoLogon(ByRef bExpired As Boolean, _
        ByRef bExpiredDaysWarning As Boolean, _
        ByRef sExpiredDaysWarningMsg As String) As Integer
        ' Shows the logon dialog, then sends LoginEx with a seven-element array. On success,
        ' elements 2 to 6 come back filled by the server: user ID, whether a password change is
        ' allowed, the expired flag, the warning flag and the warning text. On failure it shows
        ' the server's message and calls itself again, up to three failed attempts counted in
        ' m_iLogonAttempts.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler

        Dim iRetFromFunc As Integer
        Dim sMsg As String

        iRetFromFunc = Me.DoLogonDisplay()
        If Not iRetFromFunc = 0 Then Return iRetError

        ' Call web service
        Me.m_sU_ID = ""
        ' Elements 4 to 6 go out holding the caller's current values; only a successful call
        ' copies the returned values back.
        Dim oLoginData(6) As Object
        oLoginData(0) = Me.m_sUserName
        oLoginData(1) = Me.m_sPassword
        oLoginData(2) = Me.m_sU_ID
        oLoginData(3) = Me.m_bAllowPasswordChange
        oLoginData(4) = bExpired
        oLoginData(5) = bExpiredDaysWarning
        oLoginData(6) = sExpiredDaysWarningMsg
        iRetFromFunc = Me.m_oRemoteServer.HandleRequest(Me.m_iClientVersion, _
            "MUGRemoteServerHandlerFLRapidID.clsMUGRemoteServerHandlerFLRapidID", _
            "LoginEx", oLoginData, sMsg)
        If iRetFromFunc = 0 Then
            Me.m_sU_ID = CStr(oLoginData(2))
            Me.m_bAllowPasswordChange = CBool(oLoginData(3))
            bExpired = CBool(oLoginData(4))
            bExpiredDaysWarning = CBool(oLoginData(5))
            sExpiredDaysWarningMsg = CStr(oLoginData(6))
        Else ' error or warning
            ' Worked example: the server text 'Server Error Msg: Bad password' is shown as 'Bad
            ' password'.
            If Mid(sMsg, 1, Len("Server Error Msg:")) = "Server Error Msg:" Then
                sMsg = Trim(Mid(sMsg, Len("Server Error Msg:") + 1))
            End If
            Me.m_iLogonAttempts = Me.m_iLogonAttempts + 1
            ' The third failure (attempts 1, 2, 3) ends the logon. m_bLogonError stops
            ' TimerInit_Tick from showing the same message again.
            If Me.m_iLogonAttempts >= 3 Then
                Me.m_bLogonError = True
                Me.m_sLastError = sMsg & vbNewLine & vbNewLine & "Login failed."
                MsgBox(Me.m_sLastError, , Me.Text)
                Return iRetError
            Else
                MsgBox(sMsg, , Me.Text)

                ' Retry Login
                iRetFromFunc = Me.DoLogon(bExpired, bExpiredDaysWarning, sExpiredDaysWarningMsg)
                ' Each retry shows the dialog again. The counter is not reset between retries, so
                ' the recursion is at most three calls deep.
                If Not iRetFromFunc = 0 Then Return iRetError
            End If
        End If
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".DoLogon): " & _
                                    Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' DoLogon

    ' **************************************************************************************
    ' Retrieve the review descriptions
    ' **************************************************************************************
    Private Function RetrieveReviewDescriptions() As Integer
        ' Gets one comma-separated string from the server and splits it into groups of three
        ' values: description, IsHit, IsArrest. Worked example: 'Needs Review,1,0,No Match,0,0'
        ' gives 6 values and so 2 descriptions, the first with IsHit 1 and the second with IsHit
        ' 0.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim sReviewDescriptions As String
        Dim oRequestingData(0) As Object
        Dim sResponse As String
        Dim sValues() As String
        Dim iRetCode As Integer
        Const iNumData As Integer = 3
        Dim j As Integer
        Dim oReviewDescriptionData As clsReviewDescription

        ' Request the review descriptions from the server
        sReviewDescriptions = ""
        oRequestingData(0) = sReviewDescriptions
        iRetCode = m_oRemoteServer.HandleRequest(Me.m_iClientVersion, _
            "MUGRemoteServerHandlerFLRapidID.clsMUGRemoteServerHandlerFLRapidID", _
            "RetrieveReviewDescriptions", oRequestingData, Me.m_sLastError)
        If iRetCode <> 0 Then
            Me.m_sLastError = "Error retrieving review information from the server: " & Me.m_sLastError
            Return iRetError
        End If

        ' Parse the response
        sResponse = CStr(oRequestingData(0))
        ' An empty response splits into one empty value. CInt(1 / 3) is 0, so the array is
        ' redimensioned to no elements and no description is stored.
        sValues = Split(sResponse, ",")
        Me.m_lNumReviewDescriptions = CInt(sValues.Length / iNumData)
        ReDim Me.m_oReviewDescriptions(Me.m_lNumReviewDescriptions - 1)
        For j = 0 To Me.m_lNumReviewDescriptions - 1
            Dim x As Integer = j * iNumData
            oReviewDescriptionData = New clsReviewDescription()
            oReviewDescriptionData.Description = sValues(x + 0)
            oReviewDescriptionData.IsHit = CInt(sValues(x + 1))
            oReviewDescriptionData.IsArrest = CInt(sValues(x + 2))
            Me.m_oReviewDescriptions(j) = oReviewDescriptionData
        Next
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".RetrieveReviewDescriptions): " & _
                            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' RetrieveReviewDescriptions

    ' **************************************************************************************
    ' Do the password change display
    ' **************************************************************************************
    Private Function DoPasswordChange(ByRef bPasswordChanged As Boolean) As Integer
        ' Returns 0 with bPasswordChanged untouched when the user cancels, so callers tell a
        ' cancel from a success by that flag. On success the confirmed password becomes
        ' m_sPassword, for any later use of the stored credentials.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler

        Dim iRetFromFunc As Integer
        ' Request order: user name, user ID, new password, confirmation. The server receives both
        ' copies of the new password.
        Dim oNewPasswordData(3) As Object
        Dim sNewPassword As String = ""
        Dim sNewPasswordConfirm As String = ""
        Dim oPasswordUI As New ElviZo.clsElviZo()
        If Not oPasswordUI.Display2(Me.m_sUserName, sNewPassword, sNewPasswordConfirm) Then Return 0 ' Success - user cancelled

        ' Change the password
        Me.m_oMUGPDADisplayStatus.DisplayStatus("Change Password", "Changing password")
        oNewPasswordData(0) = Me.m_sUserName
        oNewPasswordData(1) = Me.m_sU_ID
        oNewPasswordData(2) = sNewPassword
        oNewPasswordData(3) = sNewPasswordConfirm
        iRetFromFunc = Me.m_oRemoteServer.HandleRequest(Me.m_iClientVersion, _
            "MUGRemoteServerHandlerFLRapidID.clsMUGRemoteServerHandlerFLRapidID", _
            "ChangePassword", oNewPasswordData, Me.m_sLastError)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = "Change Password failed: " & vbNewLine & vbNewLine & Me.m_sLastError
            Me.m_oMUGPDADisplayStatus.HideStatus()
            Return iRetError
        End If
        bPasswordChanged = True
        Me.m_sPassword = sNewPasswordConfirm
        Me.m_oMUGPDADisplayStatus.HideStatus()
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".DoPasswordChange): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' DoPasswordChange

    ' **************************************************************************************
    ' Do the logon 
    ' **************************************************************************************
    Private Function DoLogonDisplay() As Integer
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler

        ' Display2 fills the user name and password by reference; a False return means a cancel.
        Dim oLogonUI As New MUGPDALogonUI.clsMUGPDALogonUI()

        ' Display the logon UI
        If Not oLogonUI.Display2(Me.m_sUserName, Me.m_sPassword) Then
            ' Logon cancelled
            Me.m_bLogonError = True
            Me.m_sLastError = "Logon cancelled."
            Return iRetError
        End If

        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".DoLogonDisplay): " & _
                                    Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' DoLogonDisplay

    '-----------------------------------------------------------------------------------
    ' Place the controls on the display
    '-----------------------------------------------------------------------------------
    Private Sub PlaceControls()
        ' Sizes everything from the working area returned by GetWorkingDimensions, which also
        ' takes the input panel into account. The status panel sits at the bottom, the
        ' connectivity icon is a square at its right end, the buttons sit above it, and the list
        ' view fills the rest.
        Dim lTop As Long
        Dim lLeft As Long
        Dim lHeight As Long
        Dim lWidth As Long
        Dim oDF As New MUGPDADisplayForm.clsMUGPDADisplayForm()

        ' GETTING THE APP DIMENSIONS
        ' -----------------------------------------------------------------------------------
        oDF.GetWorkingDimensions(Me, lTop, lLeft, lHeight, lWidth, Me.InputPanel1)

        ' PLACE THE STATUS PANEL
        Me.pStatus.Top = lHeight - Me.pStatus.Height - 8
        Me.pStatus.Left = lLeft + 3
        Me.pStatus.Width = lWidth - 9

        Me.pbConnectivity.Top = 0
        Me.pbConnectivity.Height = Me.pStatus.Height
        ' The icon is square: its width equals the panel height.
        Me.pbConnectivity.Width = Me.pbConnectivity.Height
        Me.pbConnectivity.Left = Me.pStatus.Width - Me.pbConnectivity.Width
        Me.pbConnectivity.SizeMode = PictureBoxSizeMode.StretchImage
        Me.pbConnectivity.Image = Me.m_oConnectivityCheck.Image

        Me.lblStatus.Left = 0
        Me.lblStatus.Top = 0
        Me.lblStatus.Height = Me.pStatus.Height
        ' The label takes the panel width minus the icon and an 8-pixel gap.
        Me.lblStatus.Width = Me.pStatus.Width - Me.pbConnectivity.Width - 8

        ' PLACE BUTTONS
        If Me.m_oFLRapidID.IsRISCRFP(Me.m_sRFPCode) Or Me.m_oFLRapidID.IsSORFP(Me.m_sRFPCode) Then

            ' Three buttons in a row. With a 240-pixel panel, each is CInt((240 - 9) / 3) = 77
            ' wide, with 3-pixel gaps between them. RISC and SORWA share the right-hand slot.
            Me.btnNew.Top = Me.pStatus.Top - Me.btnNew.Height - 8
            Me.btnNew.Left = Me.pStatus.Left
            Me.btnNew.Width = CInt((Me.pStatus.Width - 9) / 3)

            Me.btnView.Top = Me.btnNew.Top
            Me.btnView.Left = Me.btnNew.Left + Me.btnNew.Width + 3
            Me.btnView.Width = Me.btnNew.Width

            ' Visibility follows the RFP code, so only the buttons for the current RFP show.
            Me.btnRISC.Visible = Me.m_oFLRapidID.IsRISCRFP(Me.m_sRFPCode)
            Me.btnSORWA.Visible = Me.m_oFLRapidID.IsSORFP(Me.m_sRFPCode)

            Me.btnRISC.Top = Me.btnNew.Top
            Me.btnRISC.Width = Me.btnNew.Width
            Me.btnRISC.Left = Me.pStatus.Left + Me.pStatus.Width - Me.btnRISC.Width

            Me.btnSORWA.Top = Me.btnNew.Top
            Me.btnSORWA.Width = Me.btnNew.Width
            Me.btnSORWA.Left = Me.pStatus.Left + Me.pStatus.Width - Me.btnSORWA.Width

        Else
            ' Two buttons. With a 240-pixel panel, each is CInt((240 - 6) / 2) = 117 wide, and
            ' View is aligned to the right edge.
            Me.btnNew.Top = Me.pStatus.Top - Me.btnNew.Height - 8
            Me.btnNew.Left = Me.pStatus.Left
            Me.btnNew.Width = CInt((Me.pStatus.Width - 6) / 2)

            Me.btnView.Top = Me.btnNew.Top
            Me.btnView.Width = Me.btnNew.Width
            Me.btnView.Left = Me.pStatus.Left + Me.pStatus.Width - Me.btnView.Width

            Me.btnRISC.Visible = False
            Me.btnSORWA.Visible = False
        End If

        ' PLACE THE LISTVIEW
        Me.lvTransactions.Top = lTop + 3
        Me.lvTransactions.Left = Me.pStatus.Left
        Me.lvTransactions.Width = Me.pStatus.Width
        ' The list fills from the top margin down to 6 pixels above the buttons.
        Me.lvTransactions.Height = Me.btnNew.Top - Me.lvTransactions.Top - 6

        ' CALL DOEVENTS
        System.Windows.Forms.Application.DoEvents()
    End Sub ' PlaceControls
#End Region ' Display Init

#Region "Connectivity Check"
    ' Disable Buttons
    Private Sub DisableButtons()
        ' Disables every action control, including the File and Exit menus. Handlers such as
        ' btnNew_Click, btnView_Click and mnuExit_Click check Enabled at their start, so this also
        ' stops a second action from starting while one runs.
        Me.btnNew.Enabled = False
        Me.btnView.Enabled = False
        Me.btnRISC.Enabled = False
        Me.btnSORWA.Enabled = False
        Me.mnuFile.Enabled = False
        Me.mnuExit.Enabled = False
    End Sub

    ' Enable Buttons
    Private Sub EnableButtons()
        ' Counterpart of DisableButtons. It is called when each action ends, on both its success
        ' and its error paths.
        Me.btnNew.Enabled = True
        Me.btnView.Enabled = True
        Me.btnRISC.Enabled = True
        Me.btnSORWA.Enabled = True
        Me.mnuFile.Enabled = True
        Me.mnuExit.Enabled = True
    End Sub

    ' Force connectivity check - on pbConnectivity DoubleClick
#Region "PbConnectivityDoubleClick"
    ''' <summary>
    ''' A double-click forces a fresh check and shortens the next submit tick to 10 ms. The flag
    ''' makes WorkComplete report a missing connection.
    ''' </summary>
    Private Sub pbConnectivity_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles pbConnectivity.DoubleClick
        ' Force the Timer to trigger...and update the connectivity var
        Me.m_oConnectivityCheck.ForceTimer()
        Me.m_bConnectivityForceCheck = True
        Me.TimerSubmit.Interval = 10
    End Sub
#End Region

    ' Form events - OnWorkStart
#Region "OnWorkStart"
    ''' <summary>
    ''' The icon is disabled while a check runs, so a double-click cannot force another check
    ''' mid-way; it is then repainted.
    ''' </summary>
    Private Sub m_oConnectivityCheck_WorkStart() Handles m_oConnectivityCheck.WorkStart
        Me.pbConnectivity.Enabled = False
        Me.pbConnectivity.Invalidate()
    End Sub
#End Region

    ' Form events - OnWorkComplete
    Private Sub m_oConnectivityCheck_WorkComplete() Handles m_oConnectivityCheck.WorkComplete
        ' Only a forced check shows a message, and only when connectivity is missing; routine
        ' checks just update the icon.
        If Me.m_bConnectivityForceCheck Then
            Me.m_bConnectivityForceCheck = False
            If Not Me.m_oConnectivityCheck.Connectivity Then MsgBox(Me.m_oConnectivityCheck.GetStatus(), , Me.Text)
        End If

        Me.pbConnectivity.Image = Me.m_oConnectivityCheck.Image
        Me.pbConnectivity.Enabled = True
        Me.pbConnectivity.Invalidate()
    End Sub
#End Region ' Connectivity Check

#Region "Import UI"
    ' ##################################################################################
    ' Import UI Add-In function calls
    ' ##################################################################################
    Private Function InitImportUI() As Integer
        ' Creates the import add-in once; later calls reuse it until DeInitImportUI runs. Returns
        ' 0, or 1 when creation raises an error.
        Const iRetSuccess As Integer = 0
        Const iRetFailed As Integer = 1
        On Error GoTo ErrorHandler

        If Not Me.m_bImportUIInited Then
            Me.m_oImportUI = New MUGPDAImportUI.clsImportUI()
            Me.m_bImportUIInited = True
        End If
        Return iRetSuccess

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".InitImportUI): " & _
                    Err.Number & " - " & Err.Description
        Return iRetFailed
    End Function ' InitImportUI

    Private Function DeInitImportUI() As Integer
        ' Errors from DeInit are ignored, and the reference and flag are always cleared
        ' afterwards. It can therefore be called repeatedly, as CaptureFPs and btnNew_Click both
        ' do after a failed capture.
        Const iRetSuccess As Integer = 0

        On Error Resume Next
        If Not Me.m_oImportUI Is Nothing Then
            Me.m_oImportUI.DeInit()
            Me.m_oImportUI = Nothing
        End If
        Me.m_bImportUIInited = False
        Return iRetSuccess
    End Function ' DeInitImportUI
#End Region ' Import UI

#Region "DB Functions"
    ' ----------------------------------------------------------------------------------
    ' New Transaction Button
    ' ----------------------------------------------------------------------------------
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnNew.Click
        ' Creates one transaction. It captures the prints, or for a test reads them from files.
        ' Then, under the submit lock, it builds a row with Status 'Waiting to send', writes each
        ' print to its own image file and stores the file name, inserts the row and saves the DB.
        ' The submit poll later finds the row by that status and sends it. Each failure shows a
        ' message and re-enables the buttons.
        On Error GoTo ErrorHandler
        ' allow second finger capture for FingerCapture(...)
        Dim bMatch As Boolean = (Me.m_oFLRapidID.ParseSettingsSearchMatch(Me.m_sSettings) = "Match")

        Dim sMatchKey As String = ""
        Dim sMatchValue As String = ""
        Dim oMatchDataUI As frmMatchData
        Dim bDisplayMatch As Boolean = False
        Dim sFinger1 As String = ""
        Dim oFingerImage1() As Byte
        Dim sFinger2 As String = ""
        Dim oFingerImage2() As Byte
        Dim iRetFromFunc As Integer
        Dim oDataRow() As Object
        ' Step marker included in the handler's error text, to show where a runtime error
        ' happened.
        Dim sTempCode As String = "begin"
        Dim bCaptured As Boolean = False
        Dim lNumReadBytes1 As Long = 0

        ' GUID
        Dim sGUID As String = ""
        Dim sPrint01FileName As String = ""
        Dim sPrint02FileName As String = ""

        ' The Enabled check drops clicks, and capture-key presses, while another action has the
        ' buttons disabled.
        If Not Me.btnNew.Enabled Then Exit Sub
        Me.DisableButtons()

        ' ---------------------------------------------------------------------
        ' Capture the two fingerprints

        If Me.m_bTestRecord Then
            '-------------------------------------------------------
            ' Test transaction
            Me.m_bTestRecord = False
            ' The flag is cleared at once, so only this click uses the test files. Test records
            ' always store two prints because bMatch is forced to False.
            sTempCode = "tst"
            bMatch = False
            ' 1st
            sTempCode = "tst1"
            sFinger1 = Me.m_sTestFinger1
            ' Test images are read whole from the files chosen in the test dialog. lNumReadBytes1
            ' receives each file's length and is not used afterwards.
            iRetFromFunc = Me.ReadFile(Me.m_sTestFingerFileName1, oFingerImage1, lNumReadBytes1)
            If Not iRetFromFunc = 0 Then
                MsgBox(Me.m_sLastError, , Me.Text)
                Me.EnableButtons()
                Exit Sub
            End If
            ' 2nd
            sTempCode = "tst2"
            sFinger2 = Me.m_sTestFinger2
            iRetFromFunc = Me.ReadFile(Me.m_sTestFingerFileName2, oFingerImage2, lNumReadBytes1)
            If Not iRetFromFunc = 0 Then
                MsgBox(Me.m_sLastError, , Me.Text)
                Me.EnableButtons()
                Exit Sub
            End If
        Else
            '-------------------------------------------------------
            ' Real transaction
            If bMatch Then
                ' Match mode first asks for the key and value of the demographic field to match
                ' on. Cancelling ends the click without capturing.
                oMatchDataUI = New frmMatchData()
                bDisplayMatch = oMatchDataUI.Display(sMatchKey, sMatchValue)
                If Not bDisplayMatch Then
                    Me.EnableButtons()
                    Exit Sub
                End If
            End If
            sTempCode = "fps"
            ' CaptureFPs fills both finger codes and both images. bCaptured stays False when the
            ' user cancels either capture screen, which is not treated as an error.
            iRetFromFunc = Me.CaptureFPs(sFinger1, oFingerImage1, sFinger2, oFingerImage2, bMatch, bCaptured)
            If Not iRetFromFunc = 0 Then
                Me.DeInitImportUI()
                MsgBox(Me.m_sLastError, , Me.Text)
                Me.EnableButtons()
                Exit Sub
            End If
            If Not bCaptured Then
                Me.DeInitImportUI()
                Me.EnableButtons()
                Exit Sub
            End If

            ' Check that each print is not of the same finger
            If Not bMatch And sFinger1 = sFinger2 Then
                ' Only Search mode takes two prints, so only there are two prints of the same
                ' finger refused.
                MsgBox("The two fingerprints cannot be of the same finger.")
                Me.EnableButtons()
                Exit Sub
            End If
        End If

        ' From here on the DB is changed, so the submit job must not run at the same time.
        SyncLock Me.m_oSubmitLock
            ' ---------------------------------------------------------------------
            ' Create the new database transaction
            sTempCode = "creatdb"
            ' A fresh row sized to the DB's field count; any field not set below stays Nothing.
            ReDim oDataRow(Me.m_oDB.NumFields() - 1)

            ' Created Date
            iRetFromFunc = Me.m_oDB.SetFieldValue("DT_Created", _
                            System.DateTime.Now(), oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Me.EnableButtons()
                Exit Sub
            End If

            ' Status
            iRetFromFunc = Me.m_oDB.SetFieldValue("Status", _
                            "Waiting to send", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Me.EnableButtons()
                Exit Sub
            End If

            ' Message
            iRetFromFunc = Me.m_oDB.SetFieldValue("Message", _
                            "Pending", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Me.EnableButtons()
                Exit Sub
            End If

            ' Result
            iRetFromFunc = Me.m_oDB.SetFieldValue("Result", _
                            "Pending", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Me.EnableButtons()
                Exit Sub
            End If

            ' Fingerprint
            Dim iPrintNumber1 As Integer
            ' The row stores a print number that clsFLRapidID derives from the finger code, not
            ' the code itself.
            iPrintNumber1 = Me.m_oFLRapidID.GetPrintNumber(sFinger1)
            iRetFromFunc = Me.m_oDB.SetFieldValue("Print01Finger", _
                            iPrintNumber1, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Me.EnableButtons()
                Exit Sub
            End If

            ' Store the fingerprint file separately and update the file name variable (like GUID)
            sGUID = Guid.NewGuid().ToString()
            ' The image bytes go to a file named by a new GUID, for example <guid>.fp1.bmp, and
            ' only the name goes into the row. SetupDataRowWithImages reads the bytes back when
            ' the record is sent or displayed. If a later step fails, no row names the file, and
            ' CleanImages deletes it at the next start.
            sPrint01FileName = sGUID & ".fp1.bmp"
            iRetFromFunc = Me.WriteFile(Me.m_sImagesPath & sPrint01FileName, oFingerImage1)
            If Not iRetFromFunc = 0 Then
                MsgBox(Me.m_sLastError, , Me.Text)
                Me.EnableButtons()
                Exit Sub
            End If
            iRetFromFunc = Me.m_oDB.SetFieldValue("Print01FileName", sPrint01FileName, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Me.EnableButtons()
                Exit Sub
            End If

            ' A Match captures one print, so the second finger and file are skipped. The second
            ' file reuses the same GUID with the suffix .fp2.bmp.
            If Not bMatch Then

                Dim iPrintNumber2 As Integer
                iPrintNumber2 = Me.m_oFLRapidID.GetPrintNumber(sFinger2)
                iRetFromFunc = Me.m_oDB.SetFieldValue("Print02Finger", _
                            iPrintNumber2, oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    MsgBox(Me.m_sLastError, , Me.Text)
                    Me.EnableButtons()
                    Exit Sub
                End If

                ' Store the fingerprint file separately and update the file name variable (like GUID)
                sPrint02FileName = sGUID & ".fp2.bmp"
                iRetFromFunc = Me.WriteFile(Me.m_sImagesPath & sPrint02FileName, oFingerImage2)
                If Not iRetFromFunc = 0 Then
                    MsgBox(Me.m_sLastError, , Me.Text)
                    Me.EnableButtons()
                    Exit Sub
                End If
                iRetFromFunc = Me.m_oDB.SetFieldValue("Print02FileName", sPrint02FileName, oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    MsgBox(Me.m_sLastError, , Me.Text)
                    Me.EnableButtons()
                    Exit Sub
                End If
            End If

            If bMatch Then
                ' sMatchKey is a field name chosen in frmMatchData. An error from SetFieldValue is
                ' shown together with the key and the value.
                iRetFromFunc = Me.m_oDB.SetFieldValue(sMatchKey, sMatchValue, oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = "Error setting Match demographics (Key: " & sMatchKey & ", Value: " & sMatchValue & "): " & Me.m_oDB.LastError()
                    MsgBox(Me.m_sLastError, , Me.Text)
                    Me.EnableButtons()
                    Exit Sub
                End If
            End If

            ' Insert the row into the database
            sTempCode = "insertdb"
            ' Insert, then save: the new row only reaches the XML file once SaveXMLDB has run.
            iRetFromFunc = Me.m_oDB.InsertRow(oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Me.EnableButtons()
                Exit Sub
            End If

            ' Save the database to the file system
            sTempCode = "savedb"
            iRetFromFunc = Me.m_oDB.SaveXMLDB()
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Me.EnableButtons()
                Exit Sub
            End If

            ' Refresh the listview
            sTempCode = "refreshview"
            ' The list refresh runs 100 ms later from TimerRefreshListView, which takes this same
            ' lock for the refill.
            Me.DoRefreshListView()
            Me.EnableButtons()
        End SyncLock
        Exit Sub

ErrorHandler:
        MsgBox(Me.Name & ".btnCapture): " & Err.Number & " - " & Err.Description & _
            "  (" & sTempCode & ")", , Me.Text)
        Me.EnableButtons()
        Exit Sub
    End Sub ' btnNew_Click

    ' ----------------------------------------------------------------------------------
    ' Capture the two fingerprints
    ' ----------------------------------------------------------------------------------
    Private Function CaptureFPs(ByRef sFinger1 As String, ByRef oFingerImage1() As Byte, _
        ByRef sFinger2 As String, ByRef oFingerImage2() As Byte, _
        ByVal bMatch As Boolean, ByRef bCaptured As Boolean) As Integer
        ' Wrapper that always removes the import add-in after a capture, whether it succeeded,
        ' failed or raised a runtime error, and passes CaptureFPsLl's result through.
        Const iRetFailed As Integer = 1
        On Error GoTo ErrorHandler

        Dim iRetFromFunc As Integer = Me.CaptureFPsLl(sFinger1, oFingerImage1, sFinger2, oFingerImage2, bMatch, bCaptured)
        Me.DeInitImportUI()
        Return iRetFromFunc

ErrorHandler:
        Me.DeInitImportUI()
        Me.m_sLastError = "Error (" & Me.Name & ".CaptureFPs): " & _
            Err.Number & " - " & Err.Description
        Return iRetFailed
    End Function ' CaptureFPs

    Private Function CaptureFPsLl(ByRef sFinger1 As String, ByRef oFingerImage1() As Byte, _
        ByRef sFinger2 As String, ByRef oFingerImage2() As Byte, _
        ByVal bMatch As Boolean, ByRef bCaptured As Boolean) As Integer
        ' Writes the quality config, then shows the fingerprint import screen once or twice. The
        ' first screen starts on the server's first finger, and the user may pick another of the
        ' limited fingers; the screen returns the choice in Finger, and it must be an index or
        ' middle finger. The second screen runs only in Search mode (bMatch False). A cancel on
        ' either screen returns 0 with bCaptured False.
        Const iRetFailed As Integer = 1
        On Error GoTo ErrorHandler
        Dim bUIDisplayed As Boolean
        Dim oImportUI As MUGPDAImportUI.clsImportUI

        bCaptured = False
        ' Get the 2 fingers to capture from the server settings
        sFinger1 = Me.m_sServerFinger1
        sFinger2 = Me.m_sServerFinger2

        ' Write a file containing the fingerprint quality configuration (if using it)
        If Me.WriteFPConfig() Then
            ' WriteFPConfig and InitImportUI return an Integer. A nonzero value converts to True
            ' in these If tests and means failure.
            Return iRetFailed
        End If

        ' Init the import UI. If successful, ...
        If Me.InitImportUI() Then
            Return iRetFailed
        End If

        ' Capture finger number 1 using MUGPDAImportUI add-in
        oImportUI = Me.m_oImportUI ' If it isn't inited here, it doesn't seem to be kept between display()'s
        ' Both screens use the same settings, and only Finger differs. The image comes back as
        ' bytes in ImageByteArray, read after Display returns True.
        With oImportUI
            .Finger = sFinger1
            .LimitFingers = Me.m_bLimitFingers
            .LimitedFingers = Me.m_sLimitedFingers
            .NumLimitedFingers = Me.m_iNumLimitedFingers
            .Local = True
            .KeepAlive = True
            .Compress = False
            .ReturnImageByteArrayToCaller = True
            .ImageType = MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.WSQ
            .DisplayType = MUGPDAImportUI.clsImportUI.MUGPDAImportType.MUGPDAImportFingerprint ' (0 = General Import, 1 = Photo, 2 = Fingerprint)

            ' Returns oImportUI.ImageFileName
            ' Returns oImportUI.Finger
            ' Returns oImportUI.ImageType
            ' Returns oImportUI.ImageByteArray

            ' Fingerprint 1 (Index or Middle)
            bUIDisplayed = .Display()
        End With
        oImportUI = Nothing
        If Not bUIDisplayed Then
            Return 0 ' Success, but user cancelled
        End If
        ' The image is read from the field rather than from the local variable, which was set to
        ' Nothing just above.
        oFingerImage1 = Me.m_oImportUI.ImageByteArray
        sFinger1 = Me.m_oImportUI.Finger

        ' Check if finger selected is an index or middle finger
        If sFinger1 <> "RI" And sFinger1 <> "RM" And sFinger1 <> "LI" And sFinger1 <> "LM" Then
            ' Worked example: choosing LI passes this check, while any code other than RI, RM, LI
            ' or LM fails the transaction with this message.
            Me.m_sLastError = "Invalid finger selected.  Fingerprints taken must be of an Index or Middle finger."
            Return iRetFailed
        End If

        ' Capture finger number 2
        ' Check if In "Search" mode and then capture finger number 2
        If Not (bMatch) Then
            ' Capture finger number 2 using MUGPDAImportUI add-in
            oImportUI = Me.m_oImportUI ' If it isn't inited here, it doesn't seem to be kept between display()'s
            With oImportUI
                .Finger = sFinger2
                .LimitFingers = Me.m_bLimitFingers
                .LimitedFingers = Me.m_sLimitedFingers
                .NumLimitedFingers = Me.m_iNumLimitedFingers
                .Local = True
                .KeepAlive = True
                .Compress = False
                .ReturnImageByteArrayToCaller = True
                .ImageType = MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.WSQ
                .DisplayType = MUGPDAImportUI.clsImportUI.MUGPDAImportType.MUGPDAImportFingerprint ' (0 = General Import, 1 = Photo, 2 = Fingerprint)
                ' Returns oImportUI.ImageFileName
                ' Returns oImportUI.Finger
                ' Returns oImportUI.ImageType
                ' Returns oImportUI.ImageByteArray

                ' Fingerprint 2 (Index or Middle)
                bUIDisplayed = .Display()
            End With
            oImportUI = Nothing
            If Not bUIDisplayed Then Return 0 ' Success, but user cancelled
            oFingerImage2 = Me.m_oImportUI.ImageByteArray
            sFinger2 = Me.m_oImportUI.Finger
        End If
        bCaptured = True
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".CaptureFPsLl): " & _
            Err.Number & " - " & Err.Description
        Return iRetFailed
    End Function ' CaptureFPsLl

    Private Function WriteFPConfig() As Integer
        ' Writes three 'Key: value' lines to FPConfig.cfg in m_sPath before each capture. With the
        ' defaults the file reads 'FP Quality Check: False', 'FP Quality Threshold: -1' and 'FP
        ' Quality Minutiae Points: -1'.
        Const iRetFailed As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim sFileName As String
        Dim sFileContents As String

        ' Write a file containing the fingerprint quality configuration (if using it)
        sFileName = Me.m_sPath & m_sFPConfigFileName
        sFileContents = "FP Quality Check: " & Me.m_bFPQualityCheck.ToString() & vbNewLine
        sFileContents &= "FP Quality Threshold: " & Me.m_iFPQualityThreshold.ToString() & vbNewLine
        sFileContents &= "FP Quality Minutiae Points: " & Me.m_iFPQualityMinutiaePoints.ToString() & vbNewLine
        iRetFromFunc = Me.WriteFile(sFileName, sFileContents)
        If iRetFromFunc <> 0 Then Return iRetFailed
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".WriteFPConfig: " & _
            Err.Number & " - " & Err.Description
        Return iRetFailed
    End Function ' WriteFPConfig
#End Region ' DB Functions

#Region " Refresh Listview "
    ' ####################################################################################
    ' Refresh the listview
    ' ####################################################################################
    Private Sub TimerRefreshListView_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles TimerRefreshListView.Tick
        ' One-shot refresh armed by DoRefreshListView. It disables itself, then under the submit
        ' lock refills the list, reselects the previously selected row and refreshes the pending
        ' count. Runtime errors only set m_sLastError, and nothing is shown.
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim iItemIndex As Integer = -1 ' Item that is selected

        Me.TimerRefreshListView.Enabled = False

        SyncLock Me.m_oSubmitLock
            ' Store the currently selected item in the list view (if any)
            If Me.lvTransactions.SelectedIndices.Count > 0 Then
                iItemIndex = Me.lvTransactions.SelectedIndices(0)
            End If

            ' Fill the list view
            iRetFromFunc = Me.m_oDB.FillListView(Me.lvTransactions)
            If Not iRetFromFunc = 0 Then
                MsgBox(Me.m_oDB.LastError(), , Me.Text)
                Exit Sub
            End If

            ' Restore item selection if possible
            If iItemIndex > -1 Then
                ' The selection is restored by list position, not by record key.
                Me.lvTransactions.Items(iItemIndex).Selected = True
            End If
            Me.UpdateSubmitStatus()
        End SyncLock
        Exit Sub

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".TimerRefreshListView_Tick): " & _
            Err.Number & " - " & Err.Description
    End Sub ' TimerRefreshListView_Tick

    Private Sub DoRefreshListView()
        ' Deferred by 100 ms so the refill runs after the current handler returns. Repeated calls
        ' before the tick collapse into one refresh.
        Me.TimerRefreshListView.Interval = 100  ' 100 ms
        Me.TimerRefreshListView.Enabled = True
    End Sub ' DoRefreshListView
#End Region ' Refresh Listview

#Region " File Read/Write "
    ' ===================================================================================
    ' File Read and Write
    ' ===================================================================================
    Private Function WriteFile(ByVal sFileName As String, ByRef sFileContents As String) As Integer
        ' Encodes the text as UTF-8 and passes the bytes to the byte overload.
        ' Encoding.UTF8.GetBytes adds no byte-order mark.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim oFileContents() As Byte

        oFileContents = System.Text.Encoding.UTF8.GetBytes(sFileContents)
        Return Me.WriteFile(sFileName, oFileContents)

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".WriteFile): " & _
                                    Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' WriteFile

    ''' <summary>
    ''' Creates the file, or truncates an existing one (FileMode.Create), and writes the whole
    ''' array. A Nothing array raises an error, which is reported through m_sLastError.
    ''' </summary>
    Private Function WriteFile(ByVal sFileName As String, ByRef oFileContents() As Byte) As Integer
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler

        Dim oFile As System.IO.FileStream

        oFile = New System.IO.FileStream(sFileName, IO.FileMode.Create, IO.FileAccess.Write)
        oFile.Write(oFileContents, 0, oFileContents.Length)
        oFile.Flush()
        oFile.Close()
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".WriteFile): " & _
                                    Err.Number & " - " & Err.Description
        If Not oFile Is Nothing Then oFile.Close()
        Return iRetError
    End Function ' WriteFile

    Private Function ReadFile(ByVal sFileName As String, ByRef sFileContents As String) _
        As Integer
        ' Reads the whole file as text. StreamReader assumes UTF-8 unless a byte-order mark says
        ' otherwise.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim oFile As StreamReader

        oFile = New StreamReader(sFileName)
        sFileContents = oFile.ReadToEnd
        oFile.Close()
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".ReadFile - " & _
                sFileName & "): " & _
                Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' ReadFile

    Public Function ReadFile(ByVal sFileName As String, ByRef oFileContents() As Byte, _
                    ByRef lLength As Long) As Integer
        ' Sizes the array to the file length and fills it with one Read call; lLength returns that
        ' length. sLoc names the current step for the error text. A zero-length file gives ReDim
        ' (-1), which is an empty array.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim oFile As System.IO.FileStream
        Dim sLoc As String = "begin"

        oFile = New System.IO.FileStream(sFileName, IO.FileMode.Open, IO.FileAccess.Read)

        sLoc = "len"
        lLength = oFile.Length

        sLoc = "redim"
        ReDim oFileContents(lLength - 1)

        sLoc = "read"
        oFile.Read(oFileContents, 0, lLength)

        sLoc = "close"
        oFile.Close()
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".ReadFile - " & sLoc & " - " & sFileName & "): " & _
                                    Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' ReadFile
#End Region ' File Read/Write

#Region " Error Handling "
    ' ===================================================================================
    ' Error Handling
    ' ===================================================================================

    ' Clicking on label
    Private Sub lblStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblStatus.Click
        ' A click only shows something when the label holds an error. OK clears it and restores
        ' the black text; Cancel keeps it.
        Dim iRet As MsgBoxResult

        If Me.m_bStatusError Then
            iRet = MsgBox(Me.lblStatus.Text, MsgBoxStyle.OkCancel, "Error Message")
            If iRet = MsgBoxResult.Ok Then Me.ClearErrorMessage()
        End If
    End Sub ' lblStatus_Click

    ' Set the error message on the status bar
    Private Sub SetErrorMessage(ByVal sError As String)
        ' The colour is set directly on the label, while the text goes through UpdateStatusLabel.
        ' m_bStatusError makes a later click on the label show the message.
        Me.UpdateStatusLabel("")
        Me.lblStatus.ForeColor = System.Drawing.Color.Red
        Me.UpdateStatusLabel(sError)
        Me.m_bStatusError = True
    End Sub ' SetErrorMessage

    ' Clear the error message on the status bar
    Private Sub ClearErrorMessage()
        Me.UpdateStatusLabel("")
        Me.lblStatus.ForeColor = System.Drawing.Color.Black()
        Me.m_bStatusError = False
    End Sub ' ClearErrorMessage
#End Region ' Error Handling

#Region " TimerSubmit and bwSubmit Events "
    ' ####################################################################################
    ' Submit Events (bwSubmit)
    ' ####################################################################################
    Private Sub TimerSubmit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerSubmit.Tick
        ' The timer is stopped here and re-enabled only by the completion handler, so at most one
        ' submit job runs at a time.
        Me.TimerSubmit.Enabled = False
        Me.bwSubmit.RunWorkerAsync()
    End Sub ' TimerSubmit_Tick

    Private Sub bwSubmit_DoWork(ByVal sender As Object, ByVal e As MUGPDABackgroundWorker.DoWorkEventArgs) Handles bwSubmit.DoWork
        ' Runs the poll under the submit lock. e.Result is False only when PollForSends fails or
        ' raises; no connectivity or an unregistered device returns True without sending. The
        ' error text is copied to m_sLastErrorSubmit, because UI handlers also write m_sLastError
        ' before the completion handler gets to read it.
        Dim iRetFromFunc As Integer = 0
        Me.m_sLastErrorSubmit = String.Empty

        SyncLock Me.m_oSubmitLock
            Try
                ' Check for connectivity and for device registration
                If Me.m_oConnectivityCheck.Connectivity And Me.IsDeviceRegistered() Then

                    ' Poll for records to send; ... for review updates (otherwise)
                    iRetFromFunc = Me.PollForSends()
                    If Not (iRetFromFunc = 0) Then
                        Me.m_sLastErrorSubmit = Me.m_sLastError
                        e.Result = False
                        Exit Sub
                    End If
                    e.Result = True
                    Exit Sub
                End If
                e.Result = True ' Handled by Connectivity AND Device Registration

            Catch ex As Exception
                e.Result = False
            End Try
        End SyncLock
    End Sub ' bwSubmit_DoWork

    Private Function PollForSends() As Integer
        ' Sends at most one record per poll: the first 'Waiting to send' record, with Exit For
        ' after it succeeds. Only when no record waits does it send, in the same way, at most one
        ' 'Review updated' record. Each attempt sets m_bSubmitUpdate, so the completion handler
        ' saves and polls again after 100 ms, working through the queue one record per tick.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim lNumMatchingRecords As Long
        Dim iRecIndex As Integer
        Dim lIndex As Long
        Dim lIndexes() As Long

        ' Search for transactions with a status of "Waiting to send"
        iRetFromFunc = Me.GetRecordsWithMatchingStatus("Waiting to send", lIndexes, lNumMatchingRecords, False)
        ' Passing False leaves out a record that is currently open in a display or review, so it
        ' is not sent while on screen.
        If Not iRetFromFunc = 0 Then Return iRetError

        ' Check each transaction record, sending one at a time
        For iRecIndex = 0 To lNumMatchingRecords - 1
            Me.UpdateStatusLabel("Sending ...")
            lIndex = lIndexes(iRecIndex)
            Me.m_bSubmitUpdate = True
            iRetFromFunc = Me.SendOneRecord(lIndex)
            If iRetFromFunc = 0 Then Exit For

            ' Error sending record...
            Return iRetError
        Next

        ' No more records to send; send (a) review record(s), if any
        If lNumMatchingRecords = 0 Then

            ' Send "Review updated" record (if any)
            iRetFromFunc = Me.GetRecordsWithMatchingStatus("Review updated", lIndexes, lNumMatchingRecords, False)
            If Not iRetFromFunc = 0 Then Return iRetError

            ' Check each transaction record, sending one at a time
            For iRecIndex = 0 To lNumMatchingRecords - 1
                Me.UpdateStatusLabel("Sending review ...")
                lIndex = lIndexes(iRecIndex)
                Me.m_bSubmitUpdate = True
                iRetFromFunc = Me.SendOneReview(lIndex)
                If iRetFromFunc = 0 Then Exit For

                ' Error sending record...
                Return iRetError
            Next
        End If
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".PollForSends): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' PollForSends

    ' **************************************************************************************
    ' Send one record
    ' **************************************************************************************
    Private Function SendOneRecord(ByVal lIndex As Long) As Integer
        ' Loads the row and puts the image bytes from the image files into it, then sends it. It
        ' clears the image fields again before UpdateRow, so the bytes travel to the server but
        ' are not kept in the XML DB. The images are cleared on both the success and the failure
        ' paths.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim oDataRow() As Object
        Dim sStartDate As String = ""
        Dim sEndDate As String = ""

        ' Retrieve the row contents
        iRetFromFunc = Me.m_oDB.RetrieveRowByIndex(lIndex, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            ' Error retrieving record...
            Return iRetError
        End If

        ' Set the print/front image filename to the GUID of the record
        ' (if possible)
        iRetFromFunc = Me.SetupDataRowWithImages(oDataRow)
        ' A row whose print file and stored bytes are both missing fails here and is not sent, and
        ' its status stays as it was.
        If Not iRetFromFunc = 0 Then
            Return iRetError
        End If

        iRetFromFunc = Me.SendOneRecordLl(oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.ClearImagesFromDataRow(oDataRow) ' Clear images from the data row
            Return iRetError
        End If
        Me.ClearImagesFromDataRow(oDataRow) ' Clear images from the data row

        ' Remove the print and front image bytes from the xml file...
        iRetFromFunc = Me.m_oDB.UpdateRow(oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".SendOneRecord): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' SendOneRecord

    ' **************************************************************************************
    ' Send one record
    ' **************************************************************************************
    Private Function SendOneRecordLl(ByRef oDataRow() As Object) As Integer
        ' Marks the row as sending, sends it with SubmitAndWaitVersion300, and takes back the row
        ' the server returns in element 10. On success it sets the list colour from RISCResult,
        ' the Status 'New response', the response time, the hit flags, the Result text and the
        ' initial review description, and moves any front image into a file. On a server error it
        ' marks the row Error with the server's message. Runtime errors go to the handler at the
        ' end.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim oFrontImage() As Byte
        Dim bSend As Boolean
        Dim iRetFromFunc As Integer
        Dim oRequestingData() As Object
        Dim sTempCode As String = "begin"
        Dim sRISCResult As String = ""
        Dim sMessage As String = ""
        Dim bIsHit As Boolean = False
        Dim bIsArrest As Boolean = False
        Dim sLVColor As String = ""
        Dim sHardware As String = Me.m_oDevice.GetHardware()
        Dim sFrontImageFileName As String = ""

        ' Send the record with the User ID variable in the array and call
        ' the Submit And Wait method in the Web Service
        bSend = False

        ' ####################### DO THE SENDING HERE ##################################
        sTempCode = "set"
        ' Only Message and Result show Sending. Status stays 'Waiting to send' until a response
        ' arrives, so a record cut off mid-send is picked up again by a later poll.
        iRetFromFunc = Me.m_oDB.SetFieldValue("DT_Sent", _
                System.DateTime.Now(), oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        sTempCode = "setmsg"
        iRetFromFunc = Me.m_oDB.SetFieldValue("Message", _
                "Sending", oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        sTempCode = "setrslt"
        iRetFromFunc = Me.m_oDB.SetFieldValue("Result", _
                "Sending", oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        Else
            ' Set the Error Message Database field to a blank string
            iRetFromFunc = Me.m_oDB.SetFieldValue("ErrorMessage", String.Empty, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        End If

        ' Eleven elements: user ID, a False flag, the four registration values, hardware, RFP
        ' code, settings, the field-name list from GetFieldConcatenatedToSend, and the row itself.
        ReDim oRequestingData(10)
        oRequestingData(0) = Me.m_sU_ID
        oRequestingData(1) = bSend

        ' Rapid ID Device Manager Server Information
        oRequestingData(2) = Me.m_sAgencyORI
        oRequestingData(3) = Me.m_sDeviceORI
        oRequestingData(4) = Me.m_sDeviceMnemonic
        oRequestingData(5) = Me.m_sDeviceIdentifier

        ' Fields are static and index is looked up
        oRequestingData(6) = sHardware
        oRequestingData(7) = Me.m_sRFPCode
        oRequestingData(8) = Me.m_sSettings
        oRequestingData(9) = Me.GetFieldConcatenatedToSend()
        oRequestingData(10) = oDataRow

        sTempCode = "doreq"
        iRetFromFunc = Me.m_oRemoteServer.HandleRequest(Me.m_iClientVersion, _
            "MUGRemoteServerHandlerFLRapidID.clsMUGRemoteServerHandlerFLRapidID", _
            "SubmitAndWaitVersion300", oRequestingData, Me.m_sLastError)
        sTempCode = "reqdone"

        ' Element 10 is taken back whatever the call returned; every read below uses this returned
        ' row.
        oDataRow = oRequestingData(10)
        If iRetFromFunc = 0 Then
            ' Response was properly completed
            sTempCode = "res"
            sMessage = ""
            bIsHit = False
            bIsArrest = False
            sLVColor = ""
            sTempCode = "resrsc"

            ' Get "RISCResult" response
            iRetFromFunc = Me.m_oDB.GetFieldValue("RISCResult", sRISCResult, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            ' Colour and hit by RISCResult: R gives red and a hit, Y gives yellow and a hit, G
            ' gives green, and T gives yellow without a hit. Any other value leaves no colour and
            ' no hit.
            If sRISCResult = "R" Then ' RISC Results - IDENTIFIED
                bIsHit = True
                sLVColor = "RED"
            ElseIf sRISCResult = "G" Then ' RISC Results - NOT IDENTIFIED
                sLVColor = "GREEN"
            ElseIf sRISCResult = "Y" Then ' RISC Results - AMBIGUOUS
                bIsHit = True
                sLVColor = "YELLOW"
            ElseIf sRISCResult = "T" Then ' RISC - Timeout
                sLVColor = "YELLOW"
            End If
            iRetFromFunc = Me.m_oDB.SetFieldValue("LVColor", sLVColor, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If

            iRetFromFunc = Me.m_oDB.SetFieldValue("Status", _
                "New response", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If

            ' Set the response date/time
            iRetFromFunc = Me.m_oDB.SetFieldValue("DT_Responded", System.DateTime.Now(), oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If

            ' Look at the response to see if it begins with 'NO HIT', in which case the default
            ' review description should be set to "No Hit"
            iRetFromFunc = Me.HandleInitialFalconResultValue(oDataRow, bSend, bIsArrest)
            ' bSend is still False here, so the test branches of HandleInitialFalconResultValue
            ' and HandleInitialReviewSet are not taken from this call. bIsArrest receives the hit
            ' flag worked out from the Message field.
            If Not iRetFromFunc = 0 Then
                Return iRetError
            End If

            ' Build the result
            If bIsHit = True Or bIsArrest = True Then
                ' Worked example: RISCResult Y with Message 'NO HIT' gives bIsHit True and
                ' bIsArrest False, so Result becomes 'Hit (RISC)'.
                If bIsHit = True And bIsArrest = False Then
                    sMessage = "Hit (RISC)"
                ElseIf bIsHit = False And bIsArrest = True Then
                    sMessage = "Hit (VALVARO)"
                ElseIf bIsHit = True And bIsArrest = True Then
                    sMessage = "Hit (RISC, VALVARO)"
                End If
            Else
                sMessage = "No Hit"
            End If
            iRetFromFunc = Me.m_oDB.SetFieldValue("Result", sMessage, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            ' Sets ReviewDescription from the Message text, after Status has already been set to
            ' 'New response'.
            iRetFromFunc = Me.HandleInitialReviewSet(oDataRow, bSend)
            If Not iRetFromFunc = 0 Then
                Return iRetError
            End If

            ' ----------------------------------------------------------------------------------
            ' Handle the front image; store it in a file and a path
            iRetFromFunc = Me.m_oDB.SetFieldValue("FrontImageFileName", sFrontImageFileName, oDataRow)
            ' The front-image name is blanked first, so a row with no returned image ends up with
            ' no name.
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If

            ' Get the Front image
            iRetFromFunc = Me.m_oDB.GetFieldValue("FrontImage", oFrontImage, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            Else
                ' Write the Front image to the file path
                If Not (oFrontImage Is Nothing) Then
                    sFrontImageFileName = Guid.NewGuid().ToString() & ".ffa.jpg" ' Store the front image as a JPG b/c of large file size
                    iRetFromFunc = Me.WriteFile(Me.m_sImagesPath & sFrontImageFileName, oFrontImage)
                    If Not iRetFromFunc = 0 Then
                        Return iRetError
                    End If

                    ' Store the name of the Front image file and delete the Front image
                    ' from the database
                    iRetFromFunc = Me.m_oDB.SetFieldValue("FrontImageFileName", sFrontImageFileName, oDataRow)
                    If Not iRetFromFunc = 0 Then
                        Me.m_sLastError = Me.m_oDB.LastError()
                        Return iRetError
                    End If
                    ' Clearing the bytes keeps the large image out of the XML DB.
                    ' SetupDataRowWithImages reloads it from the file when it is needed again.
                    iRetFromFunc = Me.m_oDB.SetFieldValue("FrontImage", Nothing, oDataRow)
                    If Not iRetFromFunc = 0 Then
                        Me.m_sLastError = Me.m_oDB.LastError()
                        Return iRetError
                    End If
                End If
            End If

            ' ----------------------------------------------------------------------------------
        Else  ' Response was not properly completed
            sTempCode = "reserr"
            ' The server reported a failure, so the row becomes Error. DoRecordDisplayLl later
            ' shows this ErrorMessage and offers to resend the row.
            iRetFromFunc = Me.m_oDB.SetFieldValue("Status", "Error", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            iRetFromFunc = Me.m_oDB.SetFieldValue("Message", "Error", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            iRetFromFunc = Me.m_oDB.SetFieldValue("Result", "Error", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            ' Set the Error Message Database field to the error number and message
            iRetFromFunc = Me.m_oDB.SetFieldValue("ErrorMessage", Me.m_sLastError, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If

            ' Set the response date/time
            iRetFromFunc = Me.m_oDB.SetFieldValue("DT_Responded", System.DateTime.Now(), oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        End If
        Return 0 ' Success

ErrorHandler:
        ' The handler also ends with Return 0, so SendOneRecord still writes the row back. With
        ' connectivity present and no 'timeout' in the text, the row is marked Error. Otherwise
        ' Status stays 'Waiting to send', and a later poll retries.
        Me.m_sLastError = "Error (" & sTempCode & "): " & _
            Err.Number & " - " & Err.Description
        ' Appends the error object's text and its exception detail, which go into the ErrorMessage
        ' field below.
        Me.m_sLastError &= vbNewLine & "*" & Err.ToString() & ":::" & Err.GetException().ToString()
        If Me.m_oConnectivityCheck.Connectivity And Not InStr(Me.m_sLastError, "timeout") > 0 Then
            iRetFromFunc = Me.m_oDB.SetFieldValue("Status", "Error", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            iRetFromFunc = Me.m_oDB.SetFieldValue("Message", "Error", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            iRetFromFunc = Me.m_oDB.SetFieldValue("Result", "Error", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If

            ' Set the Error Message Database field to the error number and message
            iRetFromFunc = Me.m_oDB.SetFieldValue("ErrorMessage", Me.m_sLastError, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        End If
        Return 0
    End Function ' SendOneRecordLl

    ' **************************************************************************************
    ' Send one review
    ' **************************************************************************************
    Private Function SendOneReview(ByVal lIndex As Long) As Integer
        ' Loads the row by index, sends the review, and writes the row back. The Status set by
        ' SendOneReviewLl only reaches the DB through this UpdateRow.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim oDataRow() As Object

        ' Retrieve the row contents
        iRetFromFunc = Me.m_oDB.RetrieveRowByIndex(lIndex, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.SendOneReviewLl(oDataRow)
        If Not iRetFromFunc = 0 Then
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.UpdateRow(oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".SendOneReview): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' SendOneReview

    ' **************************************************************************************
    ' Send the review information
    ' **************************************************************************************
    Private Function SendOneReviewLl(ByRef oDataRow() As Object) As Integer
        ' Sends TCN, comments, case number, reference number and description with
        ' ReviewTransactionWithRefNum. Success sets Status 'Complete'; a server error sets 'Review
        ' update error' and puts the server's message in ErrorMessage. Both outcomes return 0, so
        ' the row is saved.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim oReviewTransactionData() As Object
        Dim sTempCode As String = "begin"

        ' Clear the error message 
        sTempCode = "set"
        iRetFromFunc = Me.m_oDB.SetFieldValue("ErrorMessage", String.Empty, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        ' Collect the review information from the DB
        Dim sTCN As String
        Dim sReviewComments As String
        Dim sReviewDescription As String
        Dim sReviewCaseNumber As String
        Dim sReviewReferenceNumber As String

        sTempCode = "get"
        iRetFromFunc = Me.m_oDB.GetFieldValue("TCN", sTCN, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.GetFieldValue("ReviewDescription", sReviewDescription, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.GetFieldValue("ReviewCaseNumber", sReviewCaseNumber, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.GetFieldValue("ReviewReferenceNumber", sReviewReferenceNumber, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.GetFieldValue("ReviewComments", sReviewComments, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        ' Send the review data
        ReDim oReviewTransactionData(5)
        ' The server expects this order: user ID, TCN, comments, case number, reference number,
        ' description. It differs from the order in which the values were read above.
        oReviewTransactionData(0) = Me.m_sU_ID
        oReviewTransactionData(1) = sTCN
        oReviewTransactionData(2) = sReviewComments
        oReviewTransactionData(3) = sReviewCaseNumber
        oReviewTransactionData(4) = sReviewReferenceNumber
        oReviewTransactionData(5) = sReviewDescription
        iRetFromFunc = Me.m_oRemoteServer.HandleRequest(Me.m_iClientVersion, _
            "MUGRemoteServerHandlerFLRapidID.clsMUGRemoteServerHandlerFLRapidID", _
            "ReviewTransactionWithRefNum", oReviewTransactionData, Me.m_sLastError)

        ' Handle the value returned
        If iRetFromFunc = 0 Then
            ' Success - change status of record
            iRetFromFunc = Me.m_oDB.SetFieldValue("Status", "Complete", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        Else
            ' Error
            iRetFromFunc = Me.m_oDB.SetFieldValue("Status", "Review update error", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            iRetFromFunc = Me.m_oDB.SetFieldValue("ErrorMessage", Me.m_sLastError, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        End If
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".SendOneReviewLl): " & _
            Err.Number & " - " & Err.Description
        Me.m_sLastError &= vbNewLine & vbNewLine & Err.ToString()
        Me.m_sLastError &= vbNewLine & vbNewLine & Err.GetException().ToString()
        ' As in SendOneRecordLl: without connectivity, or with 'timeout' in the text, Status stays
        ' 'Review updated' and a later poll retries. The handler returns 0 either way.
        If Me.m_oConnectivityCheck.Connectivity And Not InStr(Me.m_sLastError, "timeout") > 0 Then
            iRetFromFunc = Me.m_oDB.SetFieldValue("Status", "Review update error", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If

            ' Set the Error Message Database field to the error number and message
            iRetFromFunc = Me.m_oDB.SetFieldValue("ErrorMessage", Me.m_sLastError, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        End If
        Return 0
    End Function ' SendOneReviewLl

    ' **************************************************************************************
    ' Based on the original response Falcon value, set whether it is a hit or not for Falcon
    ' **************************************************************************************
    Private Function HandleInitialFalconResultValue(ByRef oDataRow() As Object, ByVal bTest As Boolean, ByRef bHitFalcon As Boolean) As Integer
        ' Decides the hit flag from the Message field in a fixed order. The no-hit test must come
        ' first, because 'NO HIT' also contains HIT and would otherwise count as a hit. Next,
        ' AMBIGUOUS counts as a hit; in test mode nothing further does; after that, any text
        ' containing HIT does. Anything else, including an empty Message, is not a hit.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRet As Integer
        Dim sFalconMessage As String

        ' Look at the response to see if it begins with 'NO HIT', in which case the default
        ' review description should be set to "No Hit"
        bHitFalcon = False
        iRet = Me.m_oDB.GetFieldValue("Message", sFalconMessage, oDataRow)
        If Not iRet = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        If Me.IsResponseNoHitMessage(sFalconMessage) Then
            bHitFalcon = False
        ElseIf InStr(UCase(sFalconMessage), "AMBIGUOUS") > 0 Then
            bHitFalcon = True
        ElseIf bTest Then
            bHitFalcon = False
        ElseIf InStr(UCase(sFalconMessage), "HIT") > 0 Then
            bHitFalcon = True
        End If
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".HandleInitialFalconResultValue): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' HandleInitialFalconResultValue

    ' **************************************************************************************
    ' Handle the initial review option
    ' **************************************************************************************
    Private Function HandleInitialReviewSet(ByRef oDataRow() As Object, ByVal bTest As Boolean) As Integer
        ' Clears ReviewDescription, then sets it from the Message field in this order. The no-hit
        ' list gives m_sNoHITReviewDescription. AMBIGUOUS, REG_ERR or ERROR anywhere in the text
        ' gives m_sOtherReviewDescription, as does test mode. HIT anywhere gives
        ' m_sDefaultHITReviewDescription. Example: 'REG_ERROR' contains REG_ERR and gets 'Other'.
        ' A Message with none of these leaves the description empty.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRet As Integer
        Dim sFalconMessage As String
        Dim sFalconStatus As String

        ' Check for both Result and Message
        ' Look at the response to see if it begins with 'NO HIT', in which case the default
        ' review description should be set to "No Hit"
        iRet = Me.m_oDB.GetFieldValue("Status", sFalconStatus, oDataRow)
        If Not iRet = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRet = Me.m_oDB.GetFieldValue("Message", sFalconMessage, oDataRow)
        If Not iRet = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRet = Me.m_oDB.SetFieldValue("ReviewDescription", "", oDataRow)
        If Not iRet = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        If Me.IsResponseNoHitMessage(sFalconMessage) Then
            iRet = Me.m_oDB.SetFieldValue("ReviewDescription", Me.m_sNoHITReviewDescription, oDataRow)
            If Not iRet = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        ElseIf InStr(UCase(sFalconMessage), "AMBIGUOUS") > 0 Then
            iRet = Me.m_oDB.SetFieldValue("ReviewDescription", Me.m_sOtherReviewDescription, oDataRow)
            If Not iRet = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        ElseIf InStr(UCase(sFalconMessage), "REG_ERR") > 0 Then
            iRet = Me.m_oDB.SetFieldValue("ReviewDescription", Me.m_sOtherReviewDescription, oDataRow)
            If Not iRet = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        ElseIf InStr(UCase(sFalconMessage), "ERROR") > 0 Then
            iRet = Me.m_oDB.SetFieldValue("ReviewDescription", Me.m_sOtherReviewDescription, oDataRow)
            If Not iRet = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        ElseIf bTest Then
            iRet = Me.m_oDB.SetFieldValue("ReviewDescription", Me.m_sOtherReviewDescription, oDataRow)
            If Not iRet = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        ElseIf InStr(UCase(sFalconMessage), "HIT") > 0 Or UCase(Trim(sFalconMessage)) = "HIT" Then
            iRet = Me.m_oDB.SetFieldValue("ReviewDescription", Me.m_sDefaultHITReviewDescription, oDataRow)
            If Not iRet = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        End If
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".HandleInitialReviewSet): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' HandleInitialReviewSet

    ' **************************************************************************************
    ' Based on the response string, determine if there is a no-hit response
    ' **************************************************************************************
    Private Function IsResponseNoHitMessage(ByVal sMessage As String) As Boolean
        ' Exact comparison after trimming and uppercasing both sides. Worked example: ' no_hit '
        ' matches NO_HIT. 'NO HIT FOUND' matches nothing, because the whole text must equal one
        ' entry.
        Dim sData() As String
        Dim i As Integer
        Dim bRet As Boolean = False

        ' Parse the no hit responses for possible matches
        sData = Split(Me.m_sPossibleNoHitResponses, ",")
        ' Loop through to see if this response is on the list
        For i = LBound(sData) To UBound(sData)
            If String.Equals(Trim(UCase(sMessage)), Trim(UCase(sData(i)))) Then
                bRet = True
                Exit For
            End If
        Next
        Return bRet
    End Function ' IsResponseNoHitMessage

    ' **************************************************************************************
    ' Get the DB field names, concatenated, to send to the server
    ' **************************************************************************************
    Private Function GetFieldConcatenatedToSend() As String
        ' Every field name is preceded by a comma, so the result starts with one: fields RecordID
        ' and Status give ',RecordID,Status'. A DB with no fields gives an empty string.
        Dim i As Integer
        Dim sRetData As String = String.Empty

        For i = 0 To Me.m_oDB.NumFields() - 1
            sRetData = sRetData & "," & Me.m_oDB.Fields()(i).sName
        Next

        Return sRetData
    End Function ' GetFieldConcatenatedToSend

    ' **************************************************************************************
    ' bwSubmit - RunWorkerCompleted Method
    ' **************************************************************************************
    Private Sub bwSubmit_RunWorkerCompleted(ByVal sender As Object, ByVal e As MUGPDABackgroundWorker.RunWorkerCompletedEventArgs) Handles bwSubmit.RunWorkerCompleted
        ' Rethrows any exception raised by the job. Otherwise it shows a failure in the status
        ' label. When a send was attempted, it saves the DB, refills the list and shortens the
        ' next poll to 100 ms so the queue drains quickly. When nothing was sent, it returns to
        ' the normal interval. Re-enabling TimerSubmit last starts the next cycle.
        If Not e.Error Is Nothing Then Throw e.Error

        ' Show the submit error, if any
        If Not CBool(e.Result) Then SetErrorMessage(Me.m_sLastErrorSubmit)
        If Me.m_bSubmitUpdate Then
            If Not Me.m_oDB.SaveXMLDB() = 0 Then SetErrorMessage(Me.m_oDB.LastError())
            Me.m_oDB.FillListView(Me.lvTransactions)
            Me.m_bSubmitUpdate = False
            Me.UpdateSubmitStatus()
            Me.TimerSubmit.Interval = 100
        Else
            Me.TimerSubmit.Interval = Me.m_lPollInterval  ' nothing submitted, so poll less frequently
        End If
        Me.lblStatus.Enabled = True
        Me.TimerSubmit.Enabled = True
    End Sub ' bwSubmit_RunWorkerCompleted

    ' **************************************************************************************
    ' Get the selected item from the Listview and extract out the key (Record ID)
    ' **************************************************************************************
    Private Function GetSelectedListViewKey() As String
        ' Returns an empty string when nothing is selected. Callers check the selection first,
        ' because CLng of an empty key would raise.
        If Me.lvTransactions.SelectedIndices.Count = 0 Then Return ""
        Return GetListItemKey(Me.lvTransactions.Items(Me.lvTransactions.SelectedIndices(0)))
    End Function ' GetSelectedListViewKey

    ' **************************************************************************************
    ' Given a listview item, get the record's Key (Record ID)
    ' **************************************************************************************
    Private Function GetListItemKey(ByVal oLItem As ListViewItem) As String
        ' The record key is read from the second column (subitem 1) of the list item; callers
        ' convert it with CLng.
        Return oLItem.SubItems.Item(1).Text
    End Function ' GetListItemKey

    ' ----------------------------------------------------------------------------------
    ' View button (or ENTER key on listview) has been selected
    ' ----------------------------------------------------------------------------------
    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnView.Click
        ' Pattern shared by the three display buttons: ignore the click while the buttons are
        ' disabled, disable them, run DoRecordDisplay with the flags for this view, show any
        ' error, and re-enable.
        On Error GoTo ErrorHandler

        If Not Me.btnView.Enabled Then Exit Sub
        Me.DisableButtons()
        Dim iRetFromFunc As Integer
        iRetFromFunc = Me.DoRecordDisplay(False, False)
        If Not iRetFromFunc = 0 Then
            MsgBox(Me.m_sLastError, , Me.Text)
            Me.EnableButtons()
            Exit Sub
        End If
        Me.EnableButtons()
        Exit Sub

ErrorHandler:
        MsgBox(Me.Name & ".btnView): " & Err.Number & " - " & _
                Err.Description, , Me.Text)
        Me.EnableButtons()
    End Sub ' btnView_Click

    ' ----------------------------------------------------------------------------------
    ' RISC button - display the RISC results of the selected transaction
    ' ----------------------------------------------------------------------------------
    Private Sub btnRISC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnRISC.Click
        On Error GoTo ErrorHandler

        ' Uses btnView.Enabled as the busy flag, since DisableButtons and EnableButtons switch it
        ' together with this button.
        If Not Me.btnView.Enabled Then Exit Sub
        Me.DisableButtons()
        Dim iRetFromFunc As Integer
        iRetFromFunc = Me.DoRecordDisplay(True, False)
        If Not iRetFromFunc = 0 Then
            MsgBox(Me.m_sLastError, , Me.Text)
            Me.EnableButtons()
            Exit Sub
        End If
        Me.EnableButtons()
        Exit Sub

ErrorHandler:
        MsgBox(Me.Name & ".btnRISC): " & Err.Number & " - " & _
                Err.Description, , Me.Text)
        Me.EnableButtons()
    End Sub ' btnRISC_Click

    ' ----------------------------------------------------------------------------------
    ' SORWA Button - open the sex offender registry page of a record
    ' ----------------------------------------------------------------------------------
    Private Sub btnSORWA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSORWA.Click
        On Error GoTo ErrorHandler

        If Not Me.btnView.Enabled Then Exit Sub
        Me.DisableButtons()
        Dim iRetFromFunc As Integer
        ' The second flag selects the registry-page view.
        iRetFromFunc = Me.DoRecordDisplay(False, True)
        If Not iRetFromFunc = 0 Then
            MsgBox(Me.m_sLastError, , Me.Text)
            Me.EnableButtons()
            Exit Sub
        End If
        Me.EnableButtons()
        Exit Sub

ErrorHandler:
        MsgBox(Me.Name & ".btnSORWA): " & Err.Number & " - " & _
                Err.Description, , Me.Text)
        Me.EnableButtons()
    End Sub ' btnSORWA_Click

    ' ----------------------------------------------------------------------------------
    ' View the selected transaction
    ' ----------------------------------------------------------------------------------
    Private Function DoRecordDisplay(ByVal bRISCSelect As Boolean, ByVal bSORWASelect As Boolean) As Integer
        ' Holds the submit lock for the whole display, so no send can change the DB while a record
        ' is on screen. m_sDisplayedRecordKey is set inside and cleared afterwards, on success and
        ' failure alike.
        SyncLock Me.m_oSubmitLock
            Dim iRetFromFunc As Integer = Me.DoRecordDisplayLl(bRISCSelect, bSORWASelect)
            Me.m_sDisplayedRecordKey = ""
            Return iRetFromFunc
        End SyncLock
    End Function ' DoRecordDisplay

    Private Function DoRecordDisplayLl(ByVal bRISCSelect As Boolean, ByVal bSORWASelect As Boolean) As Integer
        ' Loads the selected record by key. A record in Error only gets the resend offer.
        ' Otherwise, depending on the flags, it shows the RISC result, opens the registry page, or
        ' displays the full record with its images. Viewing a 'New response' record marks it
        ' Complete, or 'Needs Review' when its review description is the default hit one; the row
        ' is then written back and the list refreshed.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler

        Dim iRetFromFunc As Integer    ' Return value
        Dim oDataRow() As Object    ' The data row to use
        Dim lIndex As Long          ' Error Message index

        ' Data elements
        Dim bFound As Boolean
        Dim sReview As String = ""
        Dim sDBStatus As String = ""
        Dim sStatus As String = ""
        Dim sRISCResult As String = ""
        Dim sRISCFbiNumber As String = ""
        Dim sFbiNumber As String = ""
        Dim sSID As String = ""
        Dim sRISCMasterName As String = ""
        Dim sRISCIdFlag As String = ""
        Dim sRISCAction As String = ""
        Dim sMsg As String = ""

        ' Get the highlighted ListView item and retrieve the transaction
        Dim sLoc As String = "begin"
        If Me.lvTransactions.SelectedIndices.Count = 0 Then
            MsgBox("Please select a record, then click View.", , Me.Text)
            Return 0
        End If
        sLoc = "retrieve"
        Me.m_sDisplayedRecordKey = Me.GetSelectedListViewKey()
        ' CLng raises if the key column is not numeric, and the handler reports the error with
        ' sLoc.
        iRetFromFunc = Me.m_oDB.RetrieveRowByKey(CLng(Me.m_sDisplayedRecordKey), oDataRow, bFound)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        ' Get the review field and status field
        If Not bFound Then
            Me.m_sLastError = "Could not retrieve record by key."
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.GetFieldValue("ReviewDescription", sReview, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        sLoc = "check"
        iRetFromFunc = Me.m_oDB.GetFieldValue("Status", sStatus, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        sDBStatus = sStatus
        sLoc = "msg"
        ' The ErrorMessage column index is looked up so the message can be read straight from the
        ' row array below.
        iRetFromFunc = Me.m_oDB.GetFieldIndex("ErrorMessage", lIndex)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        ' For a record in Error, the message is shown. On Yes the record goes back to 'Waiting to
        ' send' with Message and Result 'Pending' and the error cleared, so the next poll sends it
        ' again. This branch returns before any of the status changes below.
        If String.Equals(sStatus, "Error") Then
            sLoc = "err"
            If MsgBox("Error Message for Record:" & vbNewLine & vbNewLine & _
                oDataRow(lIndex) & vbNewLine & vbNewLine & _
                "Do you want to re-send?", MsgBoxStyle.YesNo, Me.Text) _
                    = MsgBoxResult.Yes Then

                ' Repair the row, then update the ListView
                iRetFromFunc = Me.m_oDB.SetFieldValue("Status", _
                                "Waiting to send", oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If
                iRetFromFunc = Me.m_oDB.SetFieldValue("Message", _
                                "Pending", oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If
                iRetFromFunc = Me.m_oDB.SetFieldValue("Result", _
                                "Pending", oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If

                ' Clear the ErrorMessage and update the database
                iRetFromFunc = Me.m_oDB.SetFieldValue("ErrorMessage", String.Empty, oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If
                ' No SaveXMLDB follows here. The change is saved by a later SaveXMLDB, such as the
                ' completion handler's after the resend or the one at exit.
                iRetFromFunc = Me.m_oDB.UpdateRow(oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If

                ' Refresh the listview
                Me.DoRefreshListView()
            End If
            Return 0
        End If

        ' ---------------------------------------------------------------------
        ' If chose RISC button
        If bRISCSelect Then
            sLoc = "riscdis"
            ' RISC result
            iRetFromFunc = Me.m_oDB.GetFieldValue("RISCResult", sRISCResult, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If

            iRetFromFunc = Me.m_oDB.GetFieldValue("RISCFBI", sRISCFbiNumber, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            ' FBI
            iRetFromFunc = Me.m_oDB.GetFieldValue("FBI", sFbiNumber, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            ' RISC - master name
            iRetFromFunc = Me.m_oDB.GetFieldValue("RISCMasterName", sRISCMasterName, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            ' RISC - Id Flag
            iRetFromFunc = Me.m_oDB.GetFieldValue("RISCIdFlag", sRISCIdFlag, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            ' RISC - Action
            iRetFromFunc = Me.m_oDB.GetFieldValue("RISCAction", sRISCAction, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If

            ' Sort the data
            Select Case sRISCResult
                Case "R" ' RISC Results - IDENTIFIED
                    sMsg = "RISC Results - IDENTIFIED" & vbNewLine
                    sMsg &= vbNewLine
                    sMsg &= "Master Name: " & sRISCMasterName & vbNewLine
                    sMsg &= "FBI Number: " & sRISCFbiNumber & vbNewLine
                    sMsg &= vbNewLine
                    ' Warn the user if the RISC FBI numbers do not match
                    ' RISC Id Flag ='N' indicates the two FBI numbers do not match
                    If sRISCIdFlag = "N" Then
                        ' When RISCIdFlag is 'N', both FBI numbers are added to the message so the
                        ' user can compare them.
                        sMsg &= "The FBI numbers returned by FALCON system and the RISC system are different." & vbNewLine
                        sMsg &= vbTab & "- FALCON FBI: " & sFbiNumber & vbNewLine
                        sMsg &= vbTab & "- RISC FBI: " & sRISCFbiNumber & vbNewLine
                        sMsg &= "Further investigation may be required." & vbNewLine
                        sMsg &= vbNewLine
                    End If
                    sMsg &= "Identified in the " & sRISCAction & " database"
                Case "G" ' RISC Results - NOT IDENTIFIED
                    sMsg = "RISC Results - NOT IDENTIFIED"
                Case "Y" ' RISC Results - AMBIGUOUS
                    sMsg = "RISC Results - AMBIGUOUS"
                Case "T" ' Timeout
                    sMsg = "RISC Results - Timeout"
                Case "" ' Empty
                    sMsg = "RISC Results - Empty RISC Results"
                Case Else ' Invalid
                    sMsg = "RISC Results - Unknown/Invalid response (" & sRISCResult & ")"
            End Select

            ' Display the result
            MsgBox(sMsg, , Me.Text)

            ' First unconfirmed record - set status to "Complete"
            sLoc = "normupd"
            ' Only a first view changes the status; any other status is written back unchanged
            ' below.
            If String.Equals(sStatus, "New response") Then sDBStatus = "Complete"

            ' if chose Sex Offender Registry Web Access
        ElseIf bSORWASelect Then

            sLoc = "sodis"
            ' First, determine if SORWA URL was configured...
            If m_sSexOffenderURL = "" Then
                ' The page address is m_sSexOffenderURL followed directly by the SID, with no
                ' separator added, so both must be non-empty.
                Me.m_sLastError = "No Sex Offender URL specified.  Ensure the " & m_sSexOffenderURLFileName & " file has the SOPSURL specified."
                Return iRetError
            End If
            ' Then, pull out the SID from the record...
            iRetFromFunc = Me.m_oDB.GetFieldValue("SID", sSID, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If

            If sSID = "" Then
                Me.m_sLastError = "Empty SID returned.  Cannot link to SORWA without SID."
                Return iRetError
            End If

            ' sLoc carries the full address, so a failure to start the browser shows the address
            ' in the error text.
            sLoc = "dis   " & Me.m_sSexOffenderURL & sSID & "    url"
            ' Then, launch the browser...
            System.Diagnostics.Process.Start("IExplore.exe", Me.m_sSexOffenderURL & sSID)

            ' SORWA - First unconfirmed record - set status to "Complete"
            sLoc = "soupd"
            If String.Equals(sStatus, "New response") Then sDBStatus = "Complete"

        Else
            sLoc = "normdis"

            ' Set with front images/images...
            iRetFromFunc = Me.SetupDataRowWithImages(oDataRow)
            ' Image bytes are loaded into the row for the display and cleared again whatever
            ' DisplayRecordByKey returns, so UpdateRow below does not write them to the DB.
            If Not iRetFromFunc = 0 Then
                Return iRetError
            End If

            ' Display the record
            iRetFromFunc = Me.m_oDB.DisplayRecordByKey(CLng(Me.m_sDisplayedRecordKey), False)
            If Not iRetFromFunc = 0 Then
                Me.ClearImagesFromDataRow(oDataRow) ' Clear images from the data row
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            Me.ClearImagesFromDataRow(oDataRow) ' Clear images from the data row

            ' First unconfirmed record - set status to "Complete"
            sLoc = "normupd"
            If String.Equals(sStatus, "New response") Then sDBStatus = "Complete"
        End If

        ' If record is complete and has a HIT value, mark it as Needs Review
        If sDBStatus = "Complete" Then
            ' Worked example: a 'New response' record whose ReviewDescription is 'Needs Review'
            ' ends with Status 'Needs Review'; with 'No Match' it ends as 'Complete'.
            If sReview = Me.m_sDefaultHITReviewDescription Then
                sDBStatus = "Needs Review"
            End If
        End If

        ' Save the status
        sLoc = "sv"
        iRetFromFunc = Me.m_oDB.SetFieldValue("Status", sDBStatus, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        sLoc = "upd"
        iRetFromFunc = Me.m_oDB.UpdateRow(oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        ' Refresh the listview
        sLoc = "refr"
        Me.DoRefreshListView()
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".DoRecordDisplayLl - " & sLoc & "): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' DoRecordDisplayLl

    Private Function IsReviewDescriptionHit(ByVal sReviewDescription As String) As Boolean
        ' Looks up the first description with exactly this text and returns True only when its
        ' IsHit is 1. Unknown text, or an empty list, gives False.
        Dim i As Integer
        Dim bRet As Boolean = False

        For i = 0 To Me.m_lNumReviewDescriptions - 1
            If Me.m_oReviewDescriptions(i).Description = sReviewDescription Then
                If Me.m_oReviewDescriptions(i).IsHit = 1 Then bRet = True
                Exit For
            End If
        Next
        Return bRet
    End Function ' IsReviewDescriptionHit

    Private Function DoReviewRecord() As Integer
        ' Opens the review form for the selected record, but only when its description is a hit
        ' description or 'Other'. The form returns the edited values by reference. A cancel or an
        ' unchanged form ends without saving, and a description left at the default hit value ends
        ' with an error. Changes are written with Status 'Review updated' and saved, and
        ' PollForSends sends them once no record is waiting to be sent.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim oDataRow() As Object
        Dim bFound As Boolean

        ' Review Fields
        Dim sReviewTCN As String = ""
        Dim sReviewDescription As String = ""
        Dim sReviewCaseNumber As String = ""
        Dim sReviewReferenceNumber As String = ""
        Dim sReviewComments As String = ""

        ' Original data, if any
        Dim sOrigReviewDescription As String = ""
        Dim sOrigReviewCaseNumber As String = ""
        Dim sOrigReviewReferenceNumber As String = ""
        Dim sOrigReviewComments As String = ""
        Dim oReviewUI As frmReviewTransaction

        ' Get the selected listview item
        If Me.lvTransactions.SelectedIndices.Count = 0 Then
            Me.m_sLastError = "Please select a transaction."
            Return iRetError
        End If

        ' Retrieve the record based on the key (ID Number)
        Me.m_sDisplayedRecordKey = Me.GetSelectedListViewKey()
        ' Setting m_sDisplayedRecordKey keeps this record out of the poll's list while the form is
        ' open; mnuFileReview_Click clears it afterwards.
        iRetFromFunc = Me.m_oDB.RetrieveRowByKey(CLng(Me.m_sDisplayedRecordKey), oDataRow, bFound)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        If Not bFound Then
            Me.m_sLastError = "Could not retrieve record by key."
            Return iRetError
        End If

        ' Get the review information, if any
        iRetFromFunc = Me.m_oDB.GetFieldValue("TCN", sReviewTCN, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.GetFieldValue("ReviewDescription", sReviewDescription, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.GetFieldValue("ReviewCaseNumber", sReviewCaseNumber, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.GetFieldValue("ReviewReferenceNumber", sReviewReferenceNumber, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.GetFieldValue("ReviewComments", sReviewComments, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        ' Check to see if the review description being reviewed is a match or not; if not, then
        ' display the fact that it cannot be reviewed
        If Not Me.IsReviewDescriptionHit(sReviewDescription) And Not sReviewDescription = Me.m_sOtherReviewDescription Then
            Me.m_sLastError = "Only 'HIT' transactions can be reviewed."
            Return iRetError
        End If

        ' Save the original data
        sOrigReviewDescription = sReviewDescription
        ' The original values let the code skip the save when nothing was edited.
        sOrigReviewCaseNumber = sReviewCaseNumber
        sOrigReviewReferenceNumber = sReviewReferenceNumber
        sOrigReviewComments = sReviewComments

        ' Then, launch the Review UI
        oReviewUI = New frmReviewTransaction()
        ' The default and other descriptions and the full description list go to the form, which
        ' fills the five review values by reference. A False return is a cancel and counts as
        ' success.
        If Not oReviewUI.Display(Me.m_sDefaultHITReviewDescription, Me.m_sOtherReviewDescription, Me.m_oReviewDescriptions, Me.m_lNumReviewDescriptions, sReviewTCN, sReviewDescription, sReviewCaseNumber, sReviewReferenceNumber, sReviewComments) Then Return 0 ' Success

        ' Ensure that proper review information is entered - if not, return and exit Function
        If sReviewDescription = Me.m_sDefaultHITReviewDescription Then
            Me.m_sLastError = "You must select a Description to successfully review this transaction."
            Return iRetError
        End If

        ' Check for updates...if none, exit function
        If sOrigReviewDescription = sReviewDescription And _
            sOrigReviewCaseNumber = sReviewCaseNumber And _
            sOrigReviewReferenceNumber = sReviewReferenceNumber And _
            sOrigReviewComments = sReviewComments Then
            Return 0
        End If

        ' Save the data back to the database & update the listview, if needed
        iRetFromFunc = Me.m_oDB.SetFieldValue("ReviewDescription", sReviewDescription, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.SetFieldValue("ReviewCaseNumber", sReviewCaseNumber, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.SetFieldValue("ReviewReferenceNumber", sReviewReferenceNumber, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.SetFieldValue("ReviewComments", sReviewComments, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        ' Mark the record so the review is sent by the submit poll
        iRetFromFunc = Me.m_oDB.SetFieldValue("Status", "Review updated", oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.UpdateRow(oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        ' Save the database
        iRetFromFunc = Me.m_oDB.SaveXMLDB()
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        ' Refresh the listview
        Me.DoRefreshListView()
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".DoReviewRecord): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' DoReviewRecord

    Private Sub lvTransactions_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles lvTransactions.ItemActivate
        ' Activating a row works the same as the View button, including its Enabled check.
        Me.btnView_Click(sender, e)
    End Sub ' lvTransactions_ItemActivate

    Private Function ReadServerURLInfo(ByRef bFileExists As Boolean) As Integer
        ' Reads the 'Server URL' key from ServerURL.info in m_sPath. A missing file is success
        ' with bFileExists False; a file without the key is an error. The value is trimmed and may
        ' be empty. For a registered device DisplayInit then does not prompt, and it stops with
        ' 'No Server URL in configuration.'
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim sFileName As String = Me.m_sPath & Me.m_sServerURLFileName
        Dim oConfigData As New MUGPDAClass.clsConfigData()
        Dim sKey As String
        Dim sValue As String

        ' ----------------------------------------------------------------------------------
        ' Get the Server URL...
        bFileExists = False
        If Not File.Exists(sFileName) Then Return 0 ' Success, but no file
        iRetFromFunc = oConfigData.LoadDataFromFileLl(sFileName)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = "Error reading .info file: " & _
                oConfigData.GetConfigLastError()
            Return iRetError
        End If

        ' Store the configuration settings
        sKey = "Server URL"
        sValue = oConfigData.GetValue(sKey)
        If sValue = "Key not found!" Then
            Me.m_sLastError = "No " & sKey & " in configuration file."
            Return iRetError
        End If
        Me.m_sServerURL = Trim(sValue)
        bFileExists = True
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".ReadServerURLInfo): " & _
                                    Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' ReadServerURLInfo

    Private Function SaveServerURLInfo() As Integer
        ' Overwrites the file with one 'Server URL: <url>' line, the form that ReadServerURLInfo
        ' reads back.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer

        ' ----------------------------------------------------------------------------------
        ' Save the Server URL...
        Dim sFileName As String = Me.m_sPath & Me.m_sServerURLFileName
        Dim sFileContents As String = String.Empty
        sFileContents = "Server URL: " & Me.m_sServerURL & vbNewLine
        iRetFromFunc = Me.WriteFile(sFileName, sFileContents)
        If Not iRetFromFunc = 0 Then
            Return iRetError
        End If
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".SaveServerURLInfo): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' SaveServerURLInfo

    Private Function ReadSexOffenderURLInfo(ByRef bFileExists As Boolean) As Integer
        ' Same pattern as ReadServerURLInfo, applied to SOPSURL.info and its 'SOPS URL' key: no
        ' file is fine, but a file without the key is an error.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim sFileName As String = Me.m_sPath & Me.m_sSexOffenderURLFileName
        Dim oConfigData As New MUGPDAClass.clsConfigData()
        Dim sKey As String
        Dim sValue As String

        bFileExists = False
        If Not File.Exists(sFileName) Then Return 0 ' Success, but no file
        iRetFromFunc = oConfigData.LoadDataFromFileLl(sFileName)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = "Error reading .info file: " & _
                oConfigData.GetConfigLastError()
            Return iRetError
        End If

        ' Store the configuration settings
        sKey = "SOPS URL"
        sValue = oConfigData.GetValue(sKey)
        If sValue = "Key not found!" Then
            Me.m_sLastError = "No " & sKey & " in configuration file."
            Return iRetError
        End If
        Me.m_sSexOffenderURL = Trim(sValue)
        bFileExists = True
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".ReadSexOffenderURLInfo): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' ReadSexOffenderURLInfo

    ' **************************************************************************************
    ' Read the Settings file
    ' (Contains the most recently selected RFP, font size, match/search info)
    ' **************************************************************************************
    Private Function ReadSettings() As Integer
        ' Sets local defaults for the available settings and RFPs, then reads Settings.info. RFP
        ' and all seven setting keys must be present and non-blank, or the read fails. The seven
        ' values are joined in order into m_sSettings. FontSize is optional and only applied when
        ' it is between 8 and 20. ReadUserSettingsFromServer then runs on both paths and replaces
        ' the settings, RFP code and availability strings with the server's, so only the file's
        ' font size outlives a successful server read.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim sFileName As String = Me.m_sPath & Me.m_sSettingsFileName
        Dim oConfigData As New MUGPDAClass.clsConfigData()
        Dim sKey As String
        Dim sValue As String

        ' Example: if sDEFAULTSETTINGS had 7 characters, this would give '3111111', meaning every
        ' setting available and both Match and Search allowed.
        Me.m_sAvailableSettings = "3" & New String("1"c, clsFLRapidID.sDEFAULTSETTINGS.Length - 1)
        ' One '1' for each entry in clsFLRapidID's RFP code list, less one.
        Me.m_sAvailableRFPs = New String("1"c, Me.m_oFLRapidID.GetRFPCodeList().Length - 1)

        If Not File.Exists(sFileName) Then
            ' No .info file; hence, use default settings
            Me.m_sRFPCode = clsFLRapidID.sDEFAULTRFP
            Me.m_sSettings = clsFLRapidID.sDEFAULTSETTINGS
            iRetFromFunc = Me.ReadUserSettingsFromServer()
            If Not iRetFromFunc = 0 Then Return iRetError
            Return 0 ' Success, but no file
        End If

        ' Load the settings file, make sure it has all the correct values (RFPCode, SearchOrMatch, CriminalHistoryFull,
        ' CriminalHistorySummary, SIDOnly, WantsWarrants, IIIStatusCheck, IIICriminalHistoryFull, and optionally, FontSize)
        iRetFromFunc = oConfigData.LoadDataFromFileLl(sFileName)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = "Error reading .info file: " & _
                oConfigData.GetConfigLastError()
            Return iRetError
        End If

        ' Store the configuration settings
        sKey = "RFP"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            Me.m_sLastError = "Missing " & sKey & " value in settings file."
            Return iRetError
        End If
        Me.m_sRFPCode = sValue

        Me.m_sSettings = ""
        sKey = "SearchOrMatch"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            Me.m_sLastError = "Missing " & sKey & " value in settings file."
            Return iRetError
        End If
        Me.m_sSettings = sValue

        sKey = "CriminalHistoryFull"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            Me.m_sLastError = "Missing " & sKey & " value in settings file."
            Return iRetError
        End If
        Me.m_sSettings = Me.m_sSettings & sValue

        sKey = "CriminalHistorySummary"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            Me.m_sLastError = "Missing " & sKey & " value in settings file."
            Return iRetError
        End If
        Me.m_sSettings = Me.m_sSettings & sValue

        sKey = "SIDOnly"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            Me.m_sLastError = "Missing " & sKey & " value in settings file."
            Return iRetError
        End If
        Me.m_sSettings = Me.m_sSettings & sValue

        ' These settings are only used by some Rapid ID RFPs...they do not hurt though.
        sKey = "WantsWarrants"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            Me.m_sLastError = "Missing " & sKey & " value in settings file."
            Return iRetError
        End If
        Me.m_sSettings = Me.m_sSettings & sValue

        sKey = "IIIStatusCheck"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            Me.m_sLastError = "Missing " & sKey & " value in settings file."
            Return iRetError
        End If
        Me.m_sSettings = Me.m_sSettings & sValue

        sKey = "IIICriminalHistoryFull"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            Me.m_sLastError = "Missing " & sKey & " value in settings file."
            Return iRetError
        End If
        Me.m_sSettings = Me.m_sSettings & sValue

        ' OPTIONAL - Font Size 8 - 20 PT
        sKey = "FontSize"
        sValue = Trim(oConfigData.GetValue(sKey))
        ' Example: FontSize 12 sets a 12-point regular font, while 7, 21 or non-numeric text leave
        ' the font as it is.
        If IsNumeric(sValue) Then
            If CInt(sValue) >= 8 And CInt(sValue) <= 20 Then
                Me.lvTransactions.Font = New Font(Me.lvTransactions.Font.Name, _
                    CInt(sValue), FontStyle.Regular)
            End If
        End If

        iRetFromFunc = Me.ReadUserSettingsFromServer()
        If Not iRetFromFunc = 0 Then Return iRetError
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".ReadSettings): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' ReadSettings

    ' **************************************************************************************
    ' Read the Settings from the server
    ' **************************************************************************************
    Private Function ReadUserSettingsFromServer() As Integer
        ' Sends the user ID and gets back four strings in elements 1 to 4: settings, RFP code,
        ' available settings and available RFPs. It then rebuilds the settings so that nothing
        ' unavailable stays switched on. It falls back to the default RFP when the server's RFP
        ' code is marked unavailable.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim oSettingsData(4) As Object ' U_ID Settings (search/match info)

        Dim iRetCode As Integer
        Dim iLcv As Integer
        Dim sSettings As String = ""
        Dim sRFPCode As String = ""
        Dim sAvailableSettings As String = ""
        Dim sAvailableRFPSettings As String = ""

        Dim sNewSettings As String = ""

        ' Request the user's settings and the available settings
        iRetCode = 0
        iLcv = 0
        oSettingsData(0) = Me.m_sU_ID
        oSettingsData(1) = sSettings
        oSettingsData(2) = sRFPCode
        oSettingsData(3) = sAvailableSettings
        oSettingsData(4) = sAvailableRFPSettings
        iRetCode = m_oRemoteServer.HandleRequest(Me.m_iClientVersion, _
            "MUGRemoteServerHandlerFLRapidID.clsMUGRemoteServerHandlerFLRapidID", _
            "RetrieveUserSettings", oSettingsData, Me.m_sLastError)
        If iRetCode <> 0 Then
            Me.m_sLastError = "Retrieve User Settings Failed: " & vbNewLine & vbNewLine & Me.m_sLastError
            Return iRetError
        End If

        ' Parse the response
        sSettings = CStr(oSettingsData(1))
        sRFPCode = CStr(oSettingsData(2))
        sAvailableSettings = CStr(oSettingsData(3))
        sAvailableRFPSettings = CStr(oSettingsData(4))
        Me.m_sAvailableSettings = sAvailableSettings
        Me.m_sAvailableRFPs = sAvailableRFPSettings
        Me.m_sSettings = sSettings
        Me.m_sRFPCode = sRFPCode
        ' Position 1 is Search or Match: '1' or '2' forces that value, and '3' keeps the user's
        ' own choice.
        If Mid(Me.m_sAvailableSettings, 1, 1) = "1" Then
            sNewSettings = "1"
        ElseIf Mid(Me.m_sAvailableSettings, 1, 1) = "2" Then
            sNewSettings = "2"
        ElseIf Mid(Me.m_sAvailableSettings, 1, 1) = "3" Then ' If there is both a Match and Search...
            sNewSettings = Mid(Me.m_sSettings, 1, 1)
        End If

        ' Starting at index = 2, loop through and determine what settings are available
        For iLcv = 2 To Me.m_sSettings.Length
            ' Worked example: settings '2111111' with available '3011111' rebuild to '2011111'.
            ' The user's 2 at position 1 is kept and position 2 is forced to 0.
            If Mid(Me.m_sAvailableSettings, iLcv, 1) = "0" Then ' Setting not available
                sNewSettings = sNewSettings & "0"
            Else
                sNewSettings = sNewSettings & Mid(Me.m_sSettings, iLcv, 1)
            End If
        Next
        Me.m_sSettings = sNewSettings

        ' The RFP code is used as a 1-based position. For example, code 2 with available RFPs
        ' '101' reads '0', so the default RFP is used instead. A non-numeric code raises an error
        ' and ends in the handler.
        If Mid(Me.m_sAvailableRFPs, CInt(Me.m_sRFPCode), 1) = "0" Then
            Me.m_sRFPCode = clsFLRapidID.sDEFAULTRFP
        End If
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".ReadUserSettingsFromServer): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' ReadUserSettingsFromServer

    ' **************************************************************************************
    ' Save the settings (RFPCode, SearchOrMatch, CriminalHistoryFull, CriminalHistorySummary,
    ' SIDOnly, WantsWarrants, IIIStatusCheck, IIICriminalHistoryFull, and FontSize)
    ' to the settings file
    ' **************************************************************************************
    Private Function SaveSettings() As Integer
        ' Writes the RFP code, the first seven characters of m_sSettings under their key names,
        ' and the list font size, in the form ReadSettings reads. Mid past the end of the string
        ' returns an empty string. A short settings string therefore writes empty values, which
        ' ReadSettings then rejects as missing.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim sFileName As String = Me.m_sPath & Me.m_sSettingsFileName
        Dim sFileContents As String = String.Empty

        sFileContents = "RFP: " & Me.m_sRFPCode & vbNewLine
        sFileContents = sFileContents & "SearchOrMatch: " & Mid(Me.m_sSettings, 1, 1) & vbNewLine
        sFileContents = sFileContents & "CriminalHistoryFull: " & Mid(Me.m_sSettings, 2, 1) & vbNewLine
        sFileContents = sFileContents & "CriminalHistorySummary: " & Mid(Me.m_sSettings, 3, 1) & vbNewLine
        sFileContents = sFileContents & "SIDOnly: " & Mid(Me.m_sSettings, 4, 1) & vbNewLine
        ' These settings are only used by some Rapid ID RFPs...they do not hurt though.
        sFileContents = sFileContents & "WantsWarrants: " & Mid(Me.m_sSettings, 5, 1) & vbNewLine
        sFileContents = sFileContents & "IIIStatusCheck: " & Mid(Me.m_sSettings, 6, 1) & vbNewLine
        sFileContents = sFileContents & "IIICriminalHistoryFull: " & Mid(Me.m_sSettings, 7, 1) & vbNewLine

        ' Font.Size is a Single written with ToString, for example '10' or '9.75'. ReadSettings
        ' converts it back with CInt.
        sFileContents = sFileContents & "FontSize: " & Me.lvTransactions.Font.Size.ToString() & vbNewLine
        iRetFromFunc = Me.WriteFile(sFileName, sFileContents)
        If Not iRetFromFunc = 0 Then
            Return iRetError
        End If
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".SaveSettings): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' SaveSettings

    ' **************************************************************************************
    ' Read the device registration info file
    ' **************************************************************************************
    Private Function ReadDeviceInfo() As Integer
        ' Clears all registration values, then reads DeviceRegistration.info key by key. When a
        ' required key is missing, the read ends with success and the ORIs, mnemonic and serial
        ' read so far are cleared. IsDeviceRegistered is therefore only True when Agency ORI,
        ' Device ORI, Device Mnemonic, Serial Number and Device Identifier are all present. A
        ' missing Falcon UserID key becomes 'Unknown' instead of ending the read.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim sFileName As String = Me.m_sPath & Me.m_sDeviceInfoFileName
        Dim oConfigData As New MUGPDAClass.clsConfigData()
        Dim sKey As String
        Dim sValue As String

        ' ----------------------------------------------------------------------------------
        ' Get the device registration info...
        Me.m_sAgencyORI = ""
        Me.m_sDeviceORI = ""
        Me.m_sDeviceMnemonic = ""
        Me.m_sFalconUserID = ""
        Me.m_sSerialNumber = ""
        Me.m_sDeviceIdentifier = ""        ' UNIQUE

        If Not File.Exists(sFileName) Then Return 0 ' Success, but no file
        iRetFromFunc = oConfigData.LoadDataFromFileLl(sFileName)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = "Error reading .info file: " & _
                oConfigData.GetConfigLastError()
            Return iRetError
        End If

        ' Store the configuration settings
        sKey = "Agency ORI"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Then
            Me.m_sAgencyORI = ""
            Return 0 ' Success, but nothing else to get
        End If
        Me.m_sAgencyORI = sValue

        sKey = "Device ORI"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Then
            Me.m_sAgencyORI = ""
            Me.m_sDeviceORI = ""
            Return 0 ' Success, but nothing else to get
        End If
        Me.m_sDeviceORI = sValue

        sKey = "Device Mnemonic"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Then
            Me.m_sAgencyORI = ""
            Me.m_sDeviceORI = ""
            Me.m_sDeviceMnemonic = ""
            Return 0 ' Success, but nothing else to get
        End If
        Me.m_sDeviceMnemonic = sValue

        sKey = "Falcon UserID"
        sValue = Trim(oConfigData.GetValue(sKey))
        ' Backwards compatibility...
        If sValue = "Key not found!" Then
            Me.m_sFalconUserID = "Unknown"
        Else
            Me.m_sFalconUserID = sValue
        End If

        sKey = "Serial Number"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Then
            Me.m_sAgencyORI = ""
            Me.m_sDeviceORI = ""
            Me.m_sDeviceMnemonic = ""
            Me.m_sSerialNumber = ""
            Return 0 ' Success, but nothing else to get
        End If
        Me.m_sSerialNumber = sValue

        sKey = "Device Identifier"
        sValue = Trim(oConfigData.GetValue(sKey))
        If sValue = "Key not found!" Then
            Me.m_sAgencyORI = ""
            Me.m_sDeviceORI = ""
            Me.m_sDeviceMnemonic = ""
            Me.m_sSerialNumber = ""
            Me.m_sDeviceIdentifier = ""
            Return 0 ' Success, but nothing else to get
        End If
        Me.m_sDeviceIdentifier = sValue
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".ReadDeviceInfo): " & _
                                    Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' ReadDeviceInfo

    ' **************************************************************************************
    ' Save the device info details
    ' **************************************************************************************
    Private Function SaveDeviceInfo() As Integer
        ' If any of the five required values is blank, the file is deleted instead of written, so
        ' the next start sees an unregistered device. Otherwise all six values are written as the
        ' key lines that ReadDeviceInfo reads.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim sFileName As String = Me.m_sPath & Me.m_sDeviceInfoFileName
        Dim sFileContents As String = String.Empty

        If Trim(Me.m_sAgencyORI) = "" Or Trim(Me.m_sDeviceORI) = "" Or Trim(Me.m_sDeviceMnemonic) = "" Or Trim(Me.m_sSerialNumber) = "" Or Trim(Me.m_sDeviceIdentifier) = "" Then
            ' Delete .info file if it exists
            If File.Exists(sFileName) Then File.Delete(sFileName)
            Return 0
        End If
        sFileContents = "Agency ORI: " & Me.m_sAgencyORI & vbNewLine
        sFileContents = sFileContents & "Device ORI: " & Me.m_sDeviceORI & vbNewLine
        sFileContents = sFileContents & "Device Mnemonic: " & Me.m_sDeviceMnemonic & vbNewLine
        sFileContents = sFileContents & "Falcon UserID: " & Me.m_sFalconUserID & vbNewLine
        sFileContents = sFileContents & "Serial Number: " & Me.m_sSerialNumber & vbNewLine
        sFileContents = sFileContents & "Device Identifier: " & Me.m_sDeviceIdentifier & vbNewLine
        iRetFromFunc = Me.WriteFile(sFileName, sFileContents)
        If Not iRetFromFunc = 0 Then
            Return iRetError
        End If
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".SaveDeviceInfo): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' SaveDeviceInfo

    ' **************************************************************************************
    ' Update the controls on the screen
    ' **************************************************************************************
    Private Sub UpdateControls()
        ' If device is registered, enable the UI (else disable it)
        If Me.IsDeviceRegistered = True Then
            ' PlaceControls runs again so the button row matches the RFP that is now set.
            Me.btnView.Enabled = True
            Me.btnNew.Enabled = True
            Me.mnuFileSettings.Enabled = True

            ' Set the visibility for the buttons, based on the RFP
            Me.btnRISC.Visible = Me.m_oFLRapidID.IsRISCRFP(Me.m_sRFPCode)
            Me.btnSORWA.Visible = Me.m_oFLRapidID.IsSORFP(Me.m_sRFPCode)
            Me.PlaceControls()
            Exit Sub
        End If
        ' An unregistered device cannot capture, view or open settings. RISC and SORWA visibility
        ' is left as it was.
        Me.btnView.Enabled = False
        Me.btnNew.Enabled = False
        Me.mnuFileSettings.Enabled = False
    End Sub ' UpdateControls

    ' **************************************************************************************
    ' Check that a device is registered with the system.
    ' **************************************************************************************
    Private Function IsDeviceRegistered() As Boolean
        ' Registration is judged only by a non-empty device identifier, loaded from the file by
        ' ReadDeviceInfo or returned by the server at registration.
        Return Not String.IsNullOrEmpty(Me.m_sDeviceIdentifier)
    End Function ' IsDeviceRegistered

    ' **************************************************************************************
    ' Update the submit status label
    ' **************************************************************************************
    Private Sub UpdateSubmitStatus()
        ' Counts 'Waiting to send' records, including a record on display, and shows the count in
        ' the status label. With at least one waiting, it also shortens the submit timer interval
        ' to 100 ms. An unregistered device only gets a notice.
        On Error GoTo ErrorHandler
        Dim lNumMatchingRecords As Long
        Dim iRetFromFunc As Integer
        Dim sStatus As String = "Waiting to send"
        Dim lIndexes() As Long
        Dim sStatusLabel As String

        ' Don't look for submits if the device is unregistered
        If Not Me.IsDeviceRegistered() Then
            Me.UpdateStatusLabel("Device is unregistered.")
            Exit Sub
        End If

        ' Search the files for submissions of this type
        iRetFromFunc = Me.GetRecordsWithMatchingStatus(sStatus, lIndexes, lNumMatchingRecords, True)
        If Not iRetFromFunc = 0 Then
            Me.SetErrorMessage("Error: " & Me.m_sLastError)
            Exit Sub
        End If

        ' Create the status for the statusbar of the form
        If lNumMatchingRecords = 0 Then
            sStatusLabel = ""
        ElseIf lNumMatchingRecords = 1 Then
            ' Worked example: 1 gives '1 record waiting to be sent.', 3 gives '3 records waiting
            ' to be sent.', and 0 clears the label.
            sStatusLabel = lNumMatchingRecords.ToString & " record waiting to be sent."
            Me.TimerSubmit.Interval = 100
        Else
            sStatusLabel = lNumMatchingRecords.ToString & " records waiting to be sent."
            Me.TimerSubmit.Interval = 100
        End If
        Me.UpdateStatusLabel(sStatusLabel)
        Exit Sub

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".UpdateSubmitStatus): " & _
            Err.Number & " - " & Err.Description
    End Sub ' UpdateSubmitStatus 

    ' **************************************************************************************
    ' Get the number of transactions with a specified status
    ' If bIncludeDisplayedRecord is false and a record is displayed, then ignore this record
    ' in the collection of responses
    ' **************************************************************************************
    Private Function GetRecordsWithMatchingStatus(ByVal sStatus As String, _
                        ByRef lMatchingIndexes() As Long, _
                        ByRef lNumMatches As Long, _
                        ByRef bIncludeDisplayedRecord As Boolean) As Integer
        ' Searches the DB with a row whose only set field is Status and returns the matching row
        ' indexes and their count. When bIncludeDisplayedRecord is False and a record is
        ' displayed, that record's entry is marked -1. The remaining indexes are then copied into
        ' a new array one element shorter.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim oDataRow() As Object
        Dim bRecordFound As Boolean = False
        Dim bRemoveRecord As Boolean = False
        Dim iIndex As Integer
        Dim iNewIndex As Integer
        Dim lTempIndexes() As Long

        ' Get and verify field names
        Dim sRecordID As String = ""
        Dim oDerivedDataRow() As Object

        lNumMatches = 0
        ' Search for matching fields in the database
        ReDim oDataRow(Me.m_oDB.NumFields() - 1)
        ' Only Status is set in the search row; all other fields are left Nothing.
        iRetFromFunc = Me.m_oDB.SetFieldValue("Status", sStatus, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        iRetFromFunc = Me.m_oDB.SearchDB(oDataRow, lMatchingIndexes, lNumMatches)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        ' If 'bIncludeDisplayedRecord == False' AND 'sDisplayedRecordKey <> ""', then remove
        ' the displayed record from the list of matching responses (lMatchingIndexes() array)
        ' since it cannot be transmitted until view completion. This prevents the system from
        ' transmitting before the user has a chance to review the response data.
        If Not bIncludeDisplayedRecord AndAlso Me.m_sDisplayedRecordKey <> "" Then

            ' Get the record belonging to the displayed record
            iRetFromFunc = Me.m_oDB.RetrieveRowByKey(CLng(Me.m_sDisplayedRecordKey), oDataRow, bRecordFound)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If

            ' Return with success if the record doesn't exist - should never happen
            If Not bRecordFound Then Return 0 ' Success, but no record...no record removed

            ' Loop through and check to see if the displayed record key is
            ' in the list - once found, remove it from the collection
            For iIndex = 0 To lNumMatches - 1

                ' First, get the data row of each record in the new list
                iRetFromFunc = Me.m_oDB.RetrieveRowByIndex(lMatchingIndexes(iIndex), oDerivedDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If
                ' RecordID is compared as text with the displayed key string.
                iRetFromFunc = Me.m_oDB.GetFieldValue("RecordID", sRecordID, oDerivedDataRow)
                If Not iRetFromFunc = 0 Then
                    Return iRetError
                End If

                ' 'm_sDisplayedRecordKey' is the 'Key' for the Response which is being
                ' viewed, so we will remove it from the list if it is in the list
                If sRecordID = Me.m_sDisplayedRecordKey Then
                    ' Record with same 'Key' was found...remove from list
                    bRemoveRecord = True
                    lMatchingIndexes(iIndex) = -1
                    Exit For
                End If
            Next
        End If

        ' If we need to remove the displayed record from our list, copy the records in to a temp
        ' list
        If bRemoveRecord Then
            ' Worked example: matches at indexes 4, 7 and 9, with 7 on display, become 4, -1, 9
            ' and then the new array 4, 9 with a count of 2. A single match that is on display
            ' gives ReDim (-1), an empty array, and a count of 0.
            ReDim lTempIndexes(lNumMatches - 2)
            iNewIndex = 0
            For iIndex = 0 To lNumMatches - 1
                If lMatchingIndexes(iIndex) > -1 Then
                    lTempIndexes(iNewIndex) = lMatchingIndexes(iIndex)
                    iNewIndex += 1
                End If
            Next

            ' Reduce the size of the array
            lNumMatches = lNumMatches - 1

            ' Sync the new array with the Responses array
            lMatchingIndexes = lTempIndexes
        End If
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".GetRecordsWithMatchingStatus): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' GetRecordsWithMatchingStatus
#End Region ' TimerSubmit and bwSubmit Events

#Region " Utility Functions "
    ' ==================================================================================
    ' Utility Functions
    ' ==================================================================================

    ' **************************************************************************************
    ' Set the image and front image field values to null, so the image bytes are not kept
    ' in the data row
    ' **************************************************************************************
    Private Function ClearImagesFromDataRow(ByRef oDataRow() As Object) As Integer
        ' Sets the three image byte fields to Nothing and ignores SetFieldValue's return codes, so
        ' it always returns 0.
        Me.m_oDB.SetFieldValue("Print01", Nothing, oDataRow)
        Me.m_oDB.SetFieldValue("Print02", Nothing, oDataRow)
        Me.m_oDB.SetFieldValue("FrontImage", Nothing, oDataRow)
        Return 0
    End Function ' ClearImagesFromDataRow

    ' **************************************************************************************
    ' Set the image and front image field values from the image files of this transaction,
    ' writing the files from the stored bytes if the files are missing
    ' **************************************************************************************
    Private Function SetupDataRowWithImages(ByRef oDataRow() As Object) As Integer
        ' Makes each image's row field and file agree before a send or a display. For each of
        ' Print01, Print02 and FrontImage: if the named file exists, it is read into the row; if
        ' the named file is missing, it is rewritten from bytes already in the row; a name with
        ' neither is an error. Without a name, the first print needs bytes and gets a new name,
        ' while the second print and front image are only named and written when they have bytes.
        ' New names share one GUID: <guid>.fp1.bmp, <guid>.fp2.bmp, <guid>.ffa.jpg.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim oFileBytes() As Byte
        Dim lLength As Long
        Dim sGUID As String = ""
        Dim sFileName As String = ""

        iRetFromFunc = 0

        ' GUID for new file names
        sGUID = Guid.NewGuid().ToString()

        ' First print filename
        sFileName = ""
        iRetFromFunc = Me.m_oDB.GetFieldValue("Print01FileName", sFileName, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        ' Bytes for the print, in case they are stored in the record but the file
        ' is not on the device
        iRetFromFunc = Me.m_oDB.GetFieldValue("Print01", oFileBytes, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        ' If the file exists, read the bytes; else write the file from the bytes
        If Not sFileName = "" Then
            ' The file wins over the row: when both exist, the file's bytes replace those in the
            ' row.
            If File.Exists(Me.m_sImagesPath & sFileName) Then
                ' Read the file into the bytes
                iRetFromFunc = Me.ReadFile(Me.m_sImagesPath & sFileName, oFileBytes, lLength)
                If Not iRetFromFunc = 0 Then Return iRetError
                iRetFromFunc = Me.m_oDB.SetFieldValue("Print01", oFileBytes, oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If
            ElseIf Me.GetByteArrLength(oFileBytes) > 0 Then
                iRetFromFunc = Me.WriteFile(Me.m_sImagesPath & sFileName, oFileBytes)
                If Not iRetFromFunc = 0 Then Return iRetError
            Else
                Me.m_sLastError = "Missing file for transaction (" & sFileName & ")."
                Return iRetError
            End If
        Else
            ' Create the filename
            sFileName = sGUID & ".fp1.bmp"
            ' The name is stored in the row before the write. If the write fails, the callers
            ' return without writing the row back.
            iRetFromFunc = Me.m_oDB.SetFieldValue("Print01FileName", sFileName, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            If Me.GetByteArrLength(oFileBytes) > 0 Then
                iRetFromFunc = Me.WriteFile(Me.m_sImagesPath & sFileName, oFileBytes)
                If Not iRetFromFunc = 0 Then Return iRetError
            Else
                Me.m_sLastError = "Missing print and file for transaction."
                Return iRetError
            End If
        End If

        ' Deal with the second print
        sFileName = ""
        iRetFromFunc = Me.m_oDB.GetFieldValue("Print02FileName", sFileName, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        iRetFromFunc = Me.m_oDB.GetFieldValue("Print02", oFileBytes, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        ' If the file exists, read the bytes; else write the file from the bytes
        If Not sFileName = "" Then
            If File.Exists(Me.m_sImagesPath & sFileName) Then
                ' Read the file into the bytes
                iRetFromFunc = Me.ReadFile(Me.m_sImagesPath & sFileName, oFileBytes, lLength)
                If Not iRetFromFunc = 0 Then Return iRetError
                iRetFromFunc = Me.m_oDB.SetFieldValue("Print02", oFileBytes, oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If
            ElseIf Me.GetByteArrLength(oFileBytes) > 0 Then
                iRetFromFunc = Me.WriteFile(Me.m_sImagesPath & sFileName, oFileBytes)
                If Not iRetFromFunc = 0 Then Return iRetError
            Else
                Me.m_sLastError = "Missing file for transaction (" & sFileName & ")."
                Return iRetError
            End If
        ElseIf Me.GetByteArrLength(oFileBytes) > 0 Then ' Create the filename
            sFileName = sGUID & ".fp2.bmp"
            iRetFromFunc = Me.m_oDB.SetFieldValue("Print02FileName", sFileName, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            iRetFromFunc = Me.WriteFile(Me.m_sImagesPath & sFileName, oFileBytes)
            If Not iRetFromFunc = 0 Then Return iRetError
        End If ' No second print and no file (a Match captures one print): sent without one

        ' Deal with the front image
        sFileName = ""
        iRetFromFunc = Me.m_oDB.GetFieldValue("FrontImageFileName", sFileName, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If

        iRetFromFunc = Me.m_oDB.GetFieldValue("FrontImage", oFileBytes, oDataRow)
        If Not iRetFromFunc = 0 Then
            Me.m_sLastError = Me.m_oDB.LastError()
            Return iRetError
        End If
        If Not sFileName = "" Then
            If File.Exists(Me.m_sImagesPath & sFileName) Then
                ' Read the file into the bytes
                iRetFromFunc = Me.ReadFile(Me.m_sImagesPath & sFileName, oFileBytes, lLength)
                If Not iRetFromFunc = 0 Then Return iRetError
                iRetFromFunc = Me.m_oDB.SetFieldValue("FrontImage", oFileBytes, oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If
            ElseIf Me.GetByteArrLength(oFileBytes) > 0 Then
                iRetFromFunc = Me.WriteFile(Me.m_sImagesPath & sFileName, oFileBytes)
                If Not iRetFromFunc = 0 Then Return iRetError
            Else
                Me.m_sLastError = "Missing front image file for record (" & sFileName & ")."
                Return iRetError
            End If
        ElseIf Me.GetByteArrLength(oFileBytes) > 0 Then
            ' For the front image, the file is written before its name is set in the row.
            sFileName = sGUID & ".ffa.jpg"
            iRetFromFunc = Me.WriteFile(Me.m_sImagesPath & sFileName, oFileBytes)
            If Not iRetFromFunc = 0 Then Return iRetError
            iRetFromFunc = Me.m_oDB.SetFieldValue("FrontImageFileName", sFileName, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
        End If
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".SetupDataRowWithImages): " & _
            Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' SetupDataRowWithImages

    ' **************************************************************************************
    ' getByteArrLength
    ' **************************************************************************************
    Private Function GetByteArrLength(ByRef oArr() As Byte) As Integer
        ' An array that is Nothing raises on .Length, and the handler turns that into 0, so
        ' callers can test for bytes without a null check.
        On Error GoTo ErrorHandler
        Return oArr.Length
ErrorHandler:
        Return 0
    End Function ' getByteArrLength

    ' **************************************************************************************
    ' Clean the images directory
    ' *** If a fingerprint or front image is no longer referred to in the .xml file,
    '     delete it
    ' **************************************************************************************
    Private Function CleanImages() As Integer
        ' Deletes any file in the images folder, whatever its name, that no row names in
        ' Print01FileName, Print02FileName or FrontImageFileName. The three fields are tried in
        ' turn, stopping at the first match. It is called from DisplayInit under the submit lock.
        Const iRetError As Integer = 1
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim oFileList As System.IO.DirectoryInfo
        Dim oFileInfo As FileInfo
        Dim bFileFound As Boolean
        Dim oDataRow() As Object
        Dim lIndexes() As Long
        Dim lNumMatches As Long

        ' Images directory may not exist
        If Not Directory.Exists(Me.m_sImagesPath) Then Return 0

        ' Loop through each file in the images directory and search for a match to the
        ' print file names or front image file name
        oFileList = New IO.DirectoryInfo(Me.m_sImagesPath)

        ' For each file found in the directory,
        For Each oFileInfo In oFileList.GetFiles()
            bFileFound = False

            ' Search in the database for the image file name and then the front image name
            ' and delete if not found...
            ReDim oDataRow(Me.m_oDB.NumFields() - 1)
            ' A fresh row for each search, so the previous file name or field does not stay in the
            ' search pattern.
            iRetFromFunc = Me.m_oDB.SetFieldValue("Print01FileName", oFileInfo.Name, oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            iRetFromFunc = Me.m_oDB.SearchDB(oDataRow, lIndexes, lNumMatches)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                Return iRetError
            End If
            If lNumMatches > 0 Then bFileFound = True

            ' If the filename hasn't been matched, try searching based on the second print (if any)
            If Not bFileFound Then
                ReDim oDataRow(Me.m_oDB.NumFields() - 1)
                iRetFromFunc = Me.m_oDB.SetFieldValue("Print02FileName", oFileInfo.Name, oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If
                iRetFromFunc = Me.m_oDB.SearchDB(oDataRow, lIndexes, lNumMatches)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If
                If lNumMatches > 0 Then bFileFound = True
            End If

            ' If the filename hasn't been matched, try searching based on the front image
            ' filename
            If Not bFileFound Then
                ReDim oDataRow(Me.m_oDB.NumFields() - 1)
                iRetFromFunc = Me.m_oDB.SetFieldValue("FrontImageFileName", oFileInfo.Name, oDataRow)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If
                iRetFromFunc = Me.m_oDB.SearchDB(oDataRow, lIndexes, lNumMatches)
                If Not iRetFromFunc = 0 Then
                    Me.m_sLastError = Me.m_oDB.LastError()
                    Return iRetError
                End If
                If lNumMatches > 0 Then bFileFound = True
            End If

            ' Delete the image file if not found in the database
            If Not bFileFound Then File.Delete(oFileInfo.FullName)
        Next
        Return 0 ' Success

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".CleanImages)): " & _
                                    Err.Number & " - " & Err.Description
        Return iRetError
    End Function ' CleanImages
#End Region ' Utility Functions

#Region " Menu Functions "
    ' ==================================================================================
    ' Menu Functions
    ' ==================================================================================
    Private Sub mnuFileSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuFileSettings.Click
        ' Opens frmSettings with the registration values, RFP code and settings passed by
        ' reference, together with the available settings and RFPs. On OK it applies the chosen
        ' font size and saves the settings file. It then exits when the registration was reset, or
        ' otherwise lays the controls out again. DisplayInit also calls it directly, right after a
        ' device registers.
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim oFormSettings As New frmSettings()

        Dim bResetRegistration As Boolean
        Dim iFontSize As Integer ' Font size - for local use (copy back if success)

        ' Get RFP Settings
        Dim sSearchOrMatch As String = Me.m_oFLRapidID.ParseSettingsSearchMatch(Me.m_sSettings)

        ' Store the current font size for modification in the font dialog (if used)
        iFontSize = CInt(Me.lvTransactions.Font.Size())

        ' Call the settings UI
        oFormSettings.SetPath(Me.m_sPath)
        oFormSettings.SetDeviceInfoFileName(Me.m_sDeviceInfoFileName)
        oFormSettings.SetServerURLFileName(Me.m_sServerURLFileName)
        oFormSettings.SetFLRapidIDVersion(Me.m_FLRapidIDVersion)
        If Not oFormSettings.Display(Me.m_sAgencyORI, Me.m_sDeviceORI, Me.m_sDeviceMnemonic, _
                Me.m_sFalconUserID, Me.m_sSerialNumber, Me.m_sDeviceIdentifier, _
                Me.m_sRFPCode, Me.m_sSettings, Me.m_sAvailableSettings, Me.m_sAvailableRFPs, _
                bResetRegistration, iFontSize) Then Exit Sub

        ' Store the font size and resave the settings
        Me.lvTransactions.Font = New Font(Me.lvTransactions.Font.Name, _
                        iFontSize, FontStyle.Regular)
        ' SaveSettings writes m_sRFPCode and m_sSettings as the form left them.
        iRetFromFunc = Me.SaveSettings()
        If Not iRetFromFunc = 0 Then
            MsgBox(Me.m_sLastError, , Me.Text)
            Exit Sub
        End If

        ' Exit the application so the resetting of device registration can be accomplished
        If bResetRegistration = True Then
            ' Exiting lets the next start go through registration again. mnuExit_Click saves
            ' settings only if the device is still registered at that point.
            Me.mnuExit_Click(sender, e) ' Exits application
            Exit Sub
        End If

        ' Update the controls...
        Me.UpdateControls()
        Exit Sub

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".mnuFileSettings_Click): " & _
            Err.Number & " - " & Err.Description
        MsgBox(Me.m_sLastError, , Me.Text)
        Exit Sub
    End Sub ' mnuFileSettings_Click

    Private Sub mnuFileDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuFileDelete.Click
        ' After confirmation, and under the submit lock, deletes the selected record by key and
        ' saves the DB at once. It then removes the list item and selects the first remaining row.
        ' The deleted record's image files stay on disk until CleanImages runs at the next start.
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim oLItem As ListViewItem ' Listview item
        Dim sKey As String ' Key name
        Dim sLoc As String = "begin"

        sKey = ""
        If Not mnuFileDelete.Enabled Then Exit Sub
        If Me.lvTransactions.SelectedIndices.Count = 0 Then Exit Sub

        ' Delete the record
        Select Case MsgBox("Are you sure?", MsgBoxStyle.YesNo, "Delete")
            Case MsgBoxResult.Yes
                SyncLock Me.m_oSubmitLock
                    sLoc = "sel1"
                    oLItem = Me.lvTransactions.Items(Me.lvTransactions.SelectedIndices(0))

                    ' Get the row address (index) and delete the row
                    sLoc = "key"
                    sKey = Me.GetListItemKey(oLItem)
                    sLoc = "del1"
                    iRetFromFunc = Me.m_oDB.DeleteRowByKey(CLng(sKey))
                    If Not iRetFromFunc = 0 Then
                        MsgBox("Error deleting: " & Me.m_oDB.LastError(), , Me.Text)
                        Exit Sub
                    End If

                    ' Save the database
                    sLoc = "del2"
                    iRetFromFunc = Me.m_oDB.SaveXMLDB()
                    If Not iRetFromFunc = 0 Then
                        MsgBox("Error deleting*: " & Me.m_oDB.LastError(), , Me.Text)
                        Exit Sub
                    End If

                    ' Remove the listview item, select the first valid item in the lv (if any)
                    sLoc = "rem"
                    Me.lvTransactions.Items.Remove(oLItem)
                    If Me.lvTransactions.Items.Count > 0 Then
                        sLoc = "sel"
                        Me.lvTransactions.Items(0).Selected = True
                    End If

                    ' Update the submit status
                    sLoc = "upd"
                    Me.UpdateSubmitStatus()
                End SyncLock
        End Select
        Exit Sub

ErrorHandler:
        MsgBox("Error (" & Me.Name & ".mnuFileDelete_Click = " & sLoc & "): " & _
                Err.Number & " - " & Err.Description, , Me.Text)
    End Sub ' mnuFileDelete_Click

    Private Sub mnuFileTestPrints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileTestPrints.Click
        ' Collects two test fingers and image file names and turns the names into paths under
        ' m_sPath. It then runs btnNew_Click with m_bTestRecord set, so the record is built from
        ' those files instead of a capture.
        On Error GoTo ErrorHandler
        Dim bRet As Boolean = False
        Dim oTestPrintsUI As New frmTestTransaction()

        bRet = oTestPrintsUI.Display(Me.m_sTestFinger1, Me.m_sTestFinger2, Me.m_sTestFingerFileName1, Me.m_sTestFingerFileName2)
        If Not bRet Then Exit Sub

        ' File checks fail without full path names
        Me.m_sTestFingerFileName1 = Me.m_sPath & Me.m_sTestFingerFileName1
        Me.m_sTestFingerFileName2 = Me.m_sPath & Me.m_sTestFingerFileName2

        Me.m_bTestRecord = True
        Me.btnNew_Click(sender, e)
        ' Cleared again in case btnNew_Click returned before clearing it, as it does when the
        ' buttons are disabled.
        Me.m_bTestRecord = False
        Exit Sub

ErrorHandler:
        MsgBox("Error (" & Me.Name & ".mnuFileTestPrints_Click): " & _
                Err.Number & " - " & Err.Description, , Me.Text)
    End Sub ' mnuFileTestPrints_Click

    ' #######################################################################
    ' Change Password
    ' #######################################################################
    Private Sub mnuFileChangePassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileChangePassword.Click
        ' Same password change as at start-up. A server failure is shown; a cancel shows nothing.
        On Error GoTo ErrorHandler
        Dim bPasswordChanged As Boolean = False
        Dim iRet As Integer

        ' Execute the Change Password UI
        iRet = Me.DoPasswordChange(bPasswordChanged)
        If Not iRet = 0 Then
            MsgBox(Me.m_sLastError, , Me.Text)
            Exit Sub
        End If
        If bPasswordChanged Then MsgBox("Password successfully changed!", , Me.Text)
        Exit Sub

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.Name & ".ChangePassword_Click): " & _
                                    Err.Number & " - " & Err.Description
        MsgBox(Me.m_sLastError, , Me.Text)
    End Sub ' mnuFileChangePassword_Click

    ' ----------------------------------------------------------------------------------
    ' Resubmit Transaction
    ' ----------------------------------------------------------------------------------
    Private Sub mnuFileResubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileResubmit.Click
        ' Puts the selected record back to 'Waiting to send' with Message and Result 'Pending',
        ' whatever its status was, then writes and saves it under the submit lock so the next poll
        ' sends it again. ErrorMessage stays as it is until SendOneRecordLl clears it at send
        ' time.
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        Dim sKey As String = ""
        Dim sMsg As String = ""
        Dim bFound As Boolean
        Dim oDataRow() As Object

        If Not mnuFileResubmit.Enabled Then Exit Sub
        If Me.lvTransactions.SelectedIndices.Count = 0 Then Exit Sub

        SyncLock Me.m_oSubmitLock
            ' Get the record associated with the highlighted row
            sKey = Me.GetSelectedListViewKey()
            iRetFromFunc = Me.m_oDB.RetrieveRowByKey(CLng(sKey), oDataRow, bFound)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Exit Sub
            End If
            If Not bFound Then
                Me.m_sLastError = "Could not retrieve record by key."
                MsgBox(Me.m_sLastError, , Me.Text)
                Exit Sub
            End If
            iRetFromFunc = Me.m_oDB.SetFieldValue("Status", "Waiting to send", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Exit Sub
            End If
            iRetFromFunc = Me.m_oDB.SetFieldValue("Message", "Pending", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Exit Sub
            End If
            iRetFromFunc = Me.m_oDB.SetFieldValue("Result", "Pending", oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Exit Sub
            End If

            ' Update the row
            iRetFromFunc = Me.m_oDB.UpdateRow(oDataRow)
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Exit Sub
            End If

            ' Save the database
            iRetFromFunc = Me.m_oDB.SaveXMLDB()
            If Not iRetFromFunc = 0 Then
                Me.m_sLastError = Me.m_oDB.LastError()
                MsgBox(Me.m_sLastError, , Me.Text)
                Exit Sub
            End If

            ' Refresh the listview
            Me.DoRefreshListView()
        End SyncLock
        Exit Sub

ErrorHandler:
        MsgBox("Error (" & Me.Name & ".mnuResubmit): " & _
            Err.Number & " - " & Err.Description, , Me.Text)

    End Sub ' mnuFileResubmit_Click

    ' ----------------------------------------------------------------------------------
    ' Review Transaction
    ' ----------------------------------------------------------------------------------
    Private Sub mnuFileReview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileReview.Click
        ' Runs the review under the submit lock, so no send touches the record while the form is
        ' open. m_sDisplayedRecordKey is cleared on both outcomes.
        On Error GoTo ErrorHandler
        Dim iRetFromFunc As Integer
        SyncLock Me.m_oSubmitLock
            iRetFromFunc = Me.DoReviewRecord()
            If Not iRetFromFunc = 0 Then
                Me.m_sDisplayedRecordKey = ""
                MsgBox(Me.m_sLastError, , Me.Text)
                Exit Sub
            End If
            Me.m_sDisplayedRecordKey = ""
        End SyncLock
        Exit Sub

ErrorHandler:
        MsgBox("Error (" & Me.Name & ".mnuReview): " & _
            Err.Number & " - " & Err.Description, , Me.Text)

    End Sub ' mnuFileReview_Click
#End Region ' Menu Functions

End Class ' Class frmLandeVo
