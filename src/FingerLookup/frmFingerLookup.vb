' Runs a handheld fingerprint lookup. At start-up it loads local and server settings, checks for
' application updates, logs the user on and registers the device. After that it captures one or
' two fingerprints, sends them to the search service and shows the first matching record. A 10 ms
' timer started from Load drives the start-up sequence in DisplayInit, which must end with a logon
' and a registered device before Search is enabled. Integer-returning helpers share one
' convention: 0 means success, and any other value means failure, with the text left in
' m_sLastError for the caller to show.
Imports MUGPDAClass
Public Class frmFingerLookup

    ''' <summary>
    ''' Ends in a backslash so the settings, temporary and FP config file names can be appended
    ''' directly.
    ''' </summary>
    Private m_sPath As String = System.IO.Path.GetDirectoryName _
            (System.Reflection.Assembly.GetExecutingAssembly().Location) & "\"
    ''' <summary>
    ''' Full path of the running assembly, passed to PrepForUpdate when an update is prepared.
    ''' </summary>
    Private m_sExecutable As String = _
            System.Reflection.Assembly.GetExecutingAssembly().Location

    Private m_bUpdater As Boolean = False

    ''' <summary>
    ''' Read by ReadSettings and rewritten in full by SaveSettings, with one "Key: value" line per
    ''' setting.
    ''' </summary>
    Private m_sSettingsFileName As String = "FingerLookupSettings.info"
    Private m_oDevice As New MUGPDAClass.clsDevice
    Private m_sMachineName As String = ""
    Private m_sDeviceId As String = ""
    ''' <summary>
    ''' Required: DisplayInit stops when it is still empty after the settings are read or entered.
    ''' </summary>
    Private m_sCommURL As String = ""
    Private m_sUserName As String = ""
    Private m_sPassword As String = ""
    ''' <summary>
    ''' Counts failed logons across the recursive DoLogon calls; DisplayInit resets it to 0 before
    ''' the first attempt.
    ''' </summary>
    Private m_iLogonAttempts As Integer = 0
    ''' <summary>
    ''' Optional: when blank, ReadServerSettings keeps its defaults and reads nothing from the
    ''' server.
    ''' </summary>
    Private m_sFIOURL As String = ""
    ''' <summary>
    ''' Name of the server-side file that ReadServerSettings fetches through the FIO service.
    ''' </summary>
    Private m_sFIOServerCfgFileName As String = "FingerLookupServerSettings.ini"
    ''' <summary>
    ''' Optional: when blank, CheckForMobileUpdates returns success without contacting the update
    ''' service.
    ''' </summary>
    Private m_sMUURL As String = ""
    ''' <summary>
    ''' Application name passed to the update check together with the device ID.
    ''' </summary>
    Private Const m_sMUAppName As String = "MUGPDAWkst"

    ''' <summary>
    ''' Finger codes to capture, first finger at index 0. Loaded from the "Fingers" setting and
    ''' rewritten by the capture UI and by the two-finger checkbox.
    ''' </summary>
    Private m_sFingers() As String
    ''' <summary>
    ''' Kept equal to the length of m_sFingers; a value above 1 means a second finger is captured
    ''' and searched.
    ''' </summary>
    Private m_iNumFingers As Integer = 0

    ''' <summary>
    ''' When set, the capture UI is limited to m_sLimitedFingers; ReadServerSettings sets the
    ''' default list and may replace it from the server file.
    ''' </summary>
    Private m_bLimitFingers As Boolean = False
    Private m_sLimitedFingers() As String
    ''' <summary>
    ''' Count kept with m_sLimitedFingers and passed with it to the capture UI.
    ''' </summary>
    Private m_iNumLimitedFingers As Integer = 0

    Private m_bFPQualityCheck As Boolean = False
    ''' <summary>
    ''' -1 stands for "not set" in both quality values and is written that way to the FP config
    ''' file.
    ''' </summary>
    Private m_iFPQualityThreshold As Integer = -1
    Private m_iFPQualityMinutiaePoints As Integer = -1

    ''' <summary>
    ''' Written into the application folder by WriteFPConfig before each capture.
    ''' </summary>
    Private Const m_sFPConfigFileName As String = "FPConfig.cfg"

    Private m_oMUGPDACommXML As MUGPDACommXML.clsMUGPDACommXML
    Private m_oMUGPDADisplayStatus As MUGPDADisplayStatus.clsMUGPDADisplayStatus
    Private m_oFingers As MUGPDAClass.clsFingers

    ''' <summary>
    ''' Created by InitFPImportUI and released by DeInitFPImportUI after each capture and on exit.
    ''' </summary>
    Private m_oFPImportUI As MUGPDAImportUI.clsImportUI
    ''' <summary>
    ''' Guards InitFPImportUI so the capture object is created only once until DeInitFPImportUI
    ''' clears it.
    ''' </summary>
    Private m_bFPImportUIInited As Boolean = False

    ''' <summary>
    ''' Set when logon is cancelled or fails three times. Those paths show or skip their own
    ''' message, so Timer1_Tick does not show a second one.
    ''' </summary>
    Private m_bLogonError As Boolean = False
    ''' <summary>
    ''' Set after a successful logon; only then does an exit save the settings.
    ''' </summary>
    Private m_bLoggedOn As Boolean = False
    ''' <summary>
    ''' Error text left by whichever step failed; each Integer helper fills it before returning
    ''' non-zero.
    ''' </summary>
    Private m_sLastError As String

    Private Sub frmFingerLookup_Load(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles Me.Load
        ' Start-up work is moved to Timer1_Tick so it runs from the message loop after Load
        ' returns, when the form can be drawn.
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles Timer1.Tick
        On Error GoTo ErrorHandler
        Dim iRet As Integer
        Dim bExitApp As Boolean
        ' Disabled first so the start-up sequence runs only once.
        Timer1.Enabled = False
        bExitApp = False
        ' The status and finger-code helpers are created before DisplayInit because it and the
        ' search path both use them.
        m_oMUGPDADisplayStatus = New MUGPDADisplayStatus.clsMUGPDADisplayStatus
        m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, "Initializing")
        m_oFingers = New MUGPDAClass.clsFingers
        iRet = DisplayInit(bExitApp)
        ' A DisplayInit failure ends the program. The message is skipped when the logon path has
        ' already shown or suppressed its own.
        If iRet <> 0 Then
            m_oMUGPDADisplayStatus.HideStatus()
            If m_bLogonError = False Then
                MsgBox(m_sLastError, , Me.Text)
            End If
            btnExit_Click(New Object, New System.EventArgs)
            Exit Sub
        End If
        m_oMUGPDADisplayStatus.HideStatus()
        ' bExitApp is set only when the user accepted an update and the updater was started, so
        ' the form closes without an error.
        If bExitApp = True Then
            btnExit_Click(New Object, New System.EventArgs)
            Exit Sub
        End If
        btnSearch.Enabled = True
        btnSearch.Focus()
        ' The first capture starts straight away, with no press of Search needed after start-up.
        btnSearch_Click(sender, e)
        Exit Sub
' Any runtime error during start-up shows its number and text, then closes the program.
ErrorHandler:
        m_oMUGPDADisplayStatus.HideStatus()
        MsgBox("frmFingerLookup.Load: " & Err.Number & " - " & Err.Description, MsgBoxStyle.Exclamation)
        btnExit_Click(New Object, New System.EventArgs)
    End Sub

    Private Function DisplayInit(ByRef bExitApp As Boolean) As Integer
        On Error GoTo ErrorHandler
        Dim iRet As Integer
        ' Every result value starts at 1, so an error jump to ErrorHandler or an early Exit Function returns
        ' failure. 0 is set only at the end.
        DisplayInit = 1
        ' Controls are placed and the message queue is pumped so the layout appears while the
        ' slower steps below run.
        PlaceControls()
        System.Windows.Forms.Application.DoEvents()
        ' Any ReadSettings failure, including a missing settings file, falls back to asking the
        ' user for a server URL.
        iRet = ReadSettings()
        If iRet <> 0 Then
            iRet = InitializeDefaultSettings()
            If iRet <> 0 Then Exit Function
        End If
        ' Server settings are optional. A failure is only shown as information, and start-up goes
        ' on with the defaults that ReadServerSettings set first.
        iRet = ReadServerSettings()
        If iRet <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.Information, Me.Text)
        End If
        ' Both the device name and the device ID are required; they are sent with the search and
        ' registration calls.
        iRet = m_oDevice.GetDeviceName(m_sMachineName)
        If iRet <> 0 Then
            m_sLastError = m_oDevice.LastError()
            Exit Function
        End If
        iRet = m_oDevice.GetDeviceId(m_sDeviceId)
        If iRet <> 0 Then
            m_sLastError = m_oDevice.LastError()
            Exit Function
        End If
        If m_sMachineName = "" Then
            m_sLastError = "Blank MachineName retrieved on device."
            Exit Function
        End If
        If m_sDeviceId = "" Then
            m_sLastError = "Blank DeviceId retrieved on device."
            Exit Function
        End If
        If m_sCommURL = "" Then
            m_sLastError = "CommURL value is empty."
            Exit Function
        End If
        ' The button captions name the hardware key that DoKeyDown maps to each action; other
        ' hardware keeps the designer captions.
        If m_oDevice.GetHardware() = "BEU" Then
            btnSearch.Text = "Search (F1)"
            btnExit.Text = "Exit (F3)"
        ElseIf m_oDevice.GetHardware() = "DSVIISC" Then
            btnSearch.Text = "Search (F1)"
            btnExit.Text = "Exit (F4)"
        End If
        ' An update-check failure is shown but does not stop start-up.
        iRet = CheckForMobileUpdates(bExitApp)
        If iRet <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.Information, Me.Text)
        End If
        ' The updater has been started, so logon and registration are skipped and success is
        ' returned for a quiet exit.
        If bExitApp = True Then
            DisplayInit = 0
            Exit Function
        End If
        ' If this changes the box's state, chkTwoFingerSearch_CheckStateChanged runs and resets
        ' m_iNumFingers. When the box is checked, it also replaces the second finger with one
        ' derived from the first.
        chkTwoFingerSearch.Checked = (m_iNumFingers > 1)
        m_oMUGPDACommXML = New MUGPDACommXML.clsMUGPDACommXML
        m_oMUGPDACommXML.CommURL = m_sCommURL
        ' DoLogon counts attempts across its own retries, so the counter starts from zero here.
        m_iLogonAttempts = 0
        iRet = DoLogon()
        If iRet <> 0 Then
            Exit Function
        End If
        ' From here on, an exit saves the settings. Saving now also keeps a URL typed at the
        ' first-run prompt.
        m_bLoggedOn = True
        iRet = SaveSettings()
        If iRet <> 0 Then
            Exit Function
        End If
        ' Registration comes last because it sends the user name filled in by the logon.
        iRet = DoDeviceRegistration()
        If iRet <> 0 Then Exit Function
        DisplayInit = 0
        Exit Function
' A runtime error leaves the result at 1, with the error text in m_sLastError.
ErrorHandler:
        m_sLastError = "frmFingerLookup.Initialize: " & Err.Number & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Asks for the comm URL on first run, pre-filled with a relative path that counts as a cancel
    ''' if left unchanged. Either of the two preset keywords fills all three service URLs at once.
    ''' Any other entry sets only the comm URL, which turns off server settings and update checks.
    ''' The default capture is one finger, "RI".
    ''' </summary>
    Private Function InitializeDefaultSettings() As Integer
        InitializeDefaultSettings = 1
        On Error GoTo ErrorHandler
        m_sCommURL = "/fps/fps.asmx"
        m_sCommURL = InputBox("Enter the Server URL for the BrideLor Device Manager Server:" & vbCrLf & _
                vbCrLf & _
                "* The Server URL has been provided to your agency's administrator.", Me.Text, m_sCommURL)
        ' Blank input, Cancel (which makes InputBox return an empty string) and the untouched
        ' default are all treated as cancellation, so DisplayInit fails.
        If m_sCommURL = "" Or m_sCommURL = "/fps/fps.asmx" Then
            m_sLastError = "Action cancelled."
            Exit Function
        ElseIf m_sCommURL = "presetSupport" Then
            m_sCommURL = "https://support.vendor.example/fps/fps.asmx"
            m_sFIOURL = "https://support.vendor.example/fio/fio.asmx"
            m_sMUURL = "https://support.vendor.example/mu/mu.asmx"
        ElseIf m_sCommURL = "presetSite" Then
            m_sCommURL = "https://site.customer.example/fps/fps.asmx"
            m_sFIOURL = "https://site.customer.example/fio/fio.asmx"
            m_sMUURL = "https://site.customer.example/mu/mu.asmx"
        Else
            ' With no FIO or update URL, ReadServerSettings and CheckForMobileUpdates both return
            ' success without contacting a server.
            m_sFIOURL = ""
            m_sMUURL = ""
        End If
        m_sCommURL = Trim(m_sCommURL)
        m_sFIOURL = Trim(m_sFIOURL)
        m_sMUURL = Trim(m_sMUURL)
        m_iNumFingers = 1
        ReDim m_sFingers(0)
        m_sFingers(0) = "RI"
        InitializeDefaultSettings = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.Name & ".InitializeDefaultSettings: " & _
                Err.Number & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Reads the file written by SaveSettings. Returns 1 with no message when the file is absent,
    ''' which DisplayInit treats as first run.
    ''' </summary>
    Private Function ReadSettings() As Integer
        On Error GoTo ErrorHandler
        Dim sFileName As String = m_sPath & m_sSettingsFileName
        Dim oDevConfig As New MUGPDAClass.clsConfigData
        Dim iRet As Integer
        Dim sKey, sValue As String

        ReadSettings = 1
        If System.IO.File.Exists(sFileName) = False Then
            Exit Function
        End If
        iRet = oDevConfig.LoadDataFromFileLl(sFileName)
        If iRet <> 0 Then
            m_sLastError = "Error reading settings file: " & oDevConfig.GetConfigLastError()
            Exit Function
        End If
        sKey = "Comm URL"
        ' GetValue returns the text "Key not found!" for an absent key, so that text and a blank
        ' value are both treated as missing. Only Comm URL is required.
        sValue = Trim(oDevConfig.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            m_sLastError = "Missing " & sKey & " value in settings file."
            Exit Function
        End If
        m_sCommURL = sValue
        sKey = "FIO URL"
        sValue = Trim(oDevConfig.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            sValue = ""
        End If
        m_sFIOURL = sValue
        sKey = "MU URL"
        sValue = Trim(oDevConfig.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            sValue = ""
        End If
        m_sMUURL = sValue
        sKey = "Fingers"
        sValue = Trim(oDevConfig.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            sValue = "RI"
        End If
        ' A comma list gives one code per finger: "RI,RM" yields two entries and a count of 2.
        ' Only the whole value is trimmed, so "RI, RM" keeps " RM" with its space.
        m_sFingers = Split(sValue, ",")
        m_iNumFingers = m_sFingers.Length()
        ReadSettings = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.GetType.ToString() & ".ReadSettings): " & _
                Err.Number & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Writes the four settings as "Key: value" lines, using the key names ReadSettings looks up,
    ''' and replaces the whole file. Fingers are joined with commas, so entries RI and RM become
    ''' "Fingers: RI,RM".
    ''' </summary>
    Private Function SaveSettings() As Integer
        On Error GoTo ErrorHandler
        Dim sFileName As String = m_sPath & m_sSettingsFileName
        Dim sOut As String = String.Empty
        Dim iRet As Integer
        SaveSettings = 1
        sOut = "Comm URL: " & m_sCommURL & vbCrLf & _
                "FIO URL: " & m_sFIOURL & vbCrLf & _
                "MU URL: " & m_sMUURL & vbCrLf & _
                "Fingers: " & Join(m_sFingers, ",") & vbCrLf
        iRet = WriteFile(sFileName, sOut)
        If iRet <> 0 Then Exit Function
        SaveSettings = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.GetType.ToString() & ".SaveSettings): " & _
                Err.Number & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Loads finger limits and quality-check options from a file on the FIO server. Defaults are
    ''' set first, so any early return, failed or not, leaves limits on with four fingers and
    ''' quality checking off with both values at -1.
    ''' </summary>
    Private Function ReadServerSettings() As Integer
        On Error GoTo ErrorHandler
        Dim oMUGPDAWebFIO As MUGPDAWebFIO.clsMUGPDAWebFIO = _
                New MUGPDAWebFIO.clsMUGPDAWebFIO
        Dim bExistsLl As Boolean = False
        Dim iRet As Integer
        ' The server file is copied to a temporary file next to the settings file so clsConfigData
        ' can load it from disk. It is deleted as soon as it has been loaded.
        Dim sCfgFileNameLl As String = m_sPath & m_sSettingsFileName & ".temp"
        Dim sKey, sValue As String
        Dim oDevConfig As New MUGPDAClass.clsConfigData
        Dim oFileContentsLl() As Byte

        ReadServerSettings = 1

        ' Default allowed fingers, used when no server file is read.
        m_bLimitFingers = True
        m_iNumLimitedFingers = 4
        ReDim m_sLimitedFingers(m_iNumLimitedFingers - 1)
        m_sLimitedFingers(0) = "RI"
        m_sLimitedFingers(1) = "RM"
        m_sLimitedFingers(2) = "LI"
        m_sLimitedFingers(3) = "LM"

        m_bFPQualityCheck = False
        m_iFPQualityThreshold = -1
        m_iFPQualityMinutiaePoints = -1

        ' No FIO URL means there is no server file to read; the defaults stand and the result is
        ' success.
        If m_sFIOURL = "" Or _
                m_sFIOServerCfgFileName = "" Then
            ReadServerSettings = 0
            Exit Function
        End If
        oMUGPDAWebFIO.URL = m_sFIOURL
        iRet = oMUGPDAWebFIO.FileExists(True, m_sFIOServerCfgFileName, _
                bExistsLl)
        If iRet <> 0 Then
            m_sLastError = oMUGPDAWebFIO.LastError()
            Exit Function
        End If

        ' A missing server file is not an error.
        If bExistsLl = False Then
            ReadServerSettings = 0
            Exit Function
        End If

        iRet = oMUGPDAWebFIO.ReadFile(True, m_sFIOServerCfgFileName, _
                oFileContentsLl)
        If iRet <> 0 Then
            m_sLastError = oMUGPDAWebFIO.LastError()
            Exit Function
        End If
        iRet = WriteFile(sCfgFileNameLl, oFileContentsLl)
        If iRet <> 0 Then
            Exit Function
        End If
        iRet = oDevConfig.LoadDataFromFileLl(sCfgFileNameLl)
        ' The temporary copy is deleted before the load result is checked, so it is removed after
        ' a failed load as well.
        System.IO.File.Delete(sCfgFileNameLl)
        If iRet <> 0 Then
            m_sLastError = "Error reading settings file: " & oDevConfig.GetConfigLastError()
            Exit Function
        End If

        ' The defaults above set m_bLimitFingers, so this block runs whenever the file has loaded.
        ' With no "Allowed Fingers" value, limiting is turned off and Split of an empty string
        ' leaves one empty entry. The value "RI,LI" gives two entries and a count of 2.
        If m_bLimitFingers = True Then
            sKey = "Allowed Fingers"
            sValue = Trim(oDevConfig.GetValue(sKey))
            If sValue = "Key not found!" Or sValue = "" Then
                m_bLimitFingers = False
            Else
                m_bLimitFingers = True
            End If
            m_sLimitedFingers = Split(sValue, ",")
            m_iNumLimitedFingers = m_sLimitedFingers.Length()
        End If

        sKey = "FP Quality Check"
        sValue = Trim(oDevConfig.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Then
            sValue = "FALSE"
        End If
        ' Only "TRUE" in any letter case turns checking on; values such as "yes" or "1" leave it
        ' off.
        m_bFPQualityCheck = (UCase(sValue) = "TRUE")

        sKey = "FP Quality Threshold"
        sValue = Trim(oDevConfig.GetValue(sKey))
        ' Blank, missing or non-numeric text keeps -1. A numeric string is converted to Integer on
        ' assignment, so "40" becomes 40.
        If sValue = "Key not found!" Or sValue = "" Or _
                Not (IsNumeric(sValue)) Then
            m_iFPQualityThreshold = -1
        Else
            m_iFPQualityThreshold = sValue
        End If

        sKey = "FP Quality Minutiae Points"
        sValue = Trim(oDevConfig.GetValue(sKey))
        If sValue = "Key not found!" Or sValue = "" Or _
                Not (IsNumeric(sValue)) Then
            m_iFPQualityMinutiaePoints = -1
        Else
            m_iFPQualityMinutiaePoints = sValue
        End If

        ReadServerSettings = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.GetType.ToString() & ".ReadServerSettings): " & _
                Err.Number & " - " & Err.Description
    End Function


#Region "Menu Handling"

    ''' <summary>
    ''' Asks the update service whether newer files exist for this device and application. If the
    ''' user agrees at both prompts, PrepForUpdate names an executable, which is started, and
    ''' bExitApp is set so DisplayInit stops. Declining either prompt, or having no updates, returns
    ''' success with bExitApp left False.
    ''' </summary>
    Private Function CheckForMobileUpdates( _
            ByRef bExitApp As Boolean) As Integer
        On Error GoTo ErrorHandler
        Dim oMU As MUGPDAWebMU.clsMUGPDAWebMU = New MUGPDAWebMU.clsMUGPDAWebMU
        Dim bStartUpdate As Boolean = False
        Dim sNewExecutable As String = ""
        Dim iUpdatesExist As Integer = 0
        Dim iRet As Integer
        Dim oMsgBoxRet As MsgBoxResult

        CheckForMobileUpdates = 1

        If m_sMUURL = "" Then
            CheckForMobileUpdates = 0
            Exit Function
        End If

        oMU.URL = m_sMUURL

        iRet = oMU.CheckForUpdates(m_sPath, m_sDeviceId, _
                m_sMUAppName, iUpdatesExist)
        If iRet <> 0 Then
            m_sLastError = oMU.LastError()
            Exit Function
        End If

        ' Any non-zero iUpdatesExist counts as updates being available.
        If iUpdatesExist = 0 Then
            CheckForMobileUpdates = 0
            Exit Function
        End If

        oMsgBoxRet = MsgBox("There are updates available at the server.  " & _
                    "Would you like to update your " & _
                    m_oDevice.GetHardware() & " device now?", _
                    MsgBoxStyle.YesNo, "Updates Available")

        If oMsgBoxRet <> MsgBoxResult.Yes Then
            CheckForMobileUpdates = 0
            Exit Function
        End If

        m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, _
                "Preparing for update")

        iRet = oMU.PrepForUpdate(m_sExecutable, bStartUpdate, _
                sNewExecutable)
        If iRet <> 0 Then
            m_sLastError = oMU.LastError()
            Exit Function
        End If

        ' When PrepForUpdate reports nothing to start, the function returns success and start-up
        ' continues.
        If bStartUpdate = True Then
            m_oMUGPDADisplayStatus.HideStatus()
            oMsgBoxRet = MsgBox("The application will now close to " & _
                    "do the updates.  After the updates finish, " & _
                    "this application will restart.", _
                    MsgBoxStyle.OkCancel, "Install Updates")
            If oMsgBoxRet <> MsgBoxResult.Ok Then
                MsgBox("Updates cancelled.", MsgBoxStyle.OkOnly, Me.Text)
                CheckForMobileUpdates = 0
                Exit Function
            End If
            ' The flags are set before the new process starts, and the caller then closes this
            ' instance.
            m_bUpdater = True
            bExitApp = True
            Process.Start(sNewExecutable, "")
        End If
        CheckForMobileUpdates = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.GetType.ToString() & ".CheckForUpdates): " & _
                Err.Number & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Shows the logon dialog and sends the credentials. Network and bad-URI errors fail at once
    ''' without counting as attempts. Any other failure is shown, and the method calls itself to
    ''' prompt again until it succeeds, the dialog is cancelled, or a third failure ends the logon.
    ''' </summary>
    Private Function DoLogon() As Integer
        On Error GoTo ErrorHandler
        Dim bNeedsPasswordChange As Boolean = False
        Dim iRet As Integer
        Dim sMsg As String = ""
        Dim bPasswordExpiring As Boolean = False

        DoLogon = 1
        iRet = DoLogonDisplay()
        If iRet <> 0 Then Exit Function
        iRet = m_oMUGPDACommXML.FPSUserLogon(m_sUserName, m_sPassword, _
                bNeedsPasswordChange, sMsg)
        If iRet <> 0 Then
            ' The error text is matched by substring to tell connection problems apart from
            ' rejected credentials.
            If InStr(m_oMUGPDACommXML.LastError, _
                    "5 - Could not establish a connection to network") > 0 Then
                m_sLastError = "Error: Could not establish a network connection."
                Exit Function
            ElseIf InStr(m_oMUGPDACommXML.LastError, "Invalid URI") > 0 Then
                m_sLastError = "Error: Could not establish connection " & _
                        "to server; check the entered URL: " & m_oMUGPDACommXML.CommURL
                Exit Function
            End If
            ' For example, the first and second failures show the error and retry. The third sets
            ' m_bLogonError, shows the combined message itself and returns 1.
            m_iLogonAttempts = m_iLogonAttempts + 1
            If m_iLogonAttempts >= 3 Then
                m_bLogonError = True
                m_sLastError = m_oMUGPDACommXML.LastError() & vbCrLf & vbCrLf & _
                        "Login failed."
                MsgBox(m_sLastError, , Me.Text)
                Exit Function
            End If
            MsgBox(m_oMUGPDACommXML.LastError(), , Me.Text)
            ' The recursive call handles its own password-change prompt, and its failure is passed
            ' straight up.
            iRet = DoLogon()
            If iRet <> 0 Then Exit Function
        End If
        ' The server can ask for a password change. A message naming both "password" and "expire"
        ' offers the change; any other message is only shown. A failed change is shown, but the
        ' logon still succeeds.
        If bNeedsPasswordChange = True Then
            bPasswordExpiring = (InStr(sMsg, "password") > 0 And InStr(sMsg, "expire") > 0)
            If bPasswordExpiring = True Then
                sMsg = sMsg & vbCrLf & vbCrLf & "Do you want to change your " & _
                        "password now?"
                If MsgBox(sMsg, MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                    iRet = DoPasswordChange()
                    If iRet <> 0 Then
                        MsgBox(m_sLastError, , Me.Text)
                    End If
                End If
            Else
                MsgBox(sMsg, , Me.Text)
            End If
        End If
        DoLogon = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.Name & ".DoLogon: " & _
                Err.Number & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Runs DoPasswordChange from the menu and shows its error text on failure.
    ''' </summary>
    Private Sub mnuFileChangePassword_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles mnuFileChangePassword.Click
        On Error GoTo ErrorHandler
        Dim iRet As Integer
        iRet = DoPasswordChange()
        If iRet <> 0 Then
            MsgBox(m_sLastError, , Me.Text)
        End If
        Exit Sub
ErrorHandler:
        m_sLastError = "Error (" & Me.Name & ".ChangePassword_Click): " & _
                Err.Number & " - " & Err.Description
        MsgBox(m_sLastError, , Me.Text)
    End Sub

    ''' <summary>
    ''' Collects the old and new passwords in a dialog and sends them with the current user name. A
    ''' cancelled dialog returns 0 with no message. On success the stored password is replaced, so
    ''' later use of m_sPassword sees the new one.
    ''' </summary>
    Private Function DoPasswordChange() As Integer
        On Error GoTo ErrorHandler
        Dim iRet As Integer
        Dim sOldPW As String = ""
        Dim sNewPW As String = ""
        Dim oUI As ElviZo.clsElviZo
        oUI = New ElviZo.clsElviZo
        If oUI.Display2(m_sUserName, sOldPW, sNewPW) <> True Then
            DoPasswordChange = 0
            Exit Function
        End If
        m_oMUGPDADisplayStatus.DisplayStatus("Change Password", "Changing password")
        iRet = m_oMUGPDACommXML.FPSChangePassword(m_sUserName, sOldPW, sNewPW)
        If iRet <> 0 Then
            m_oMUGPDADisplayStatus.HideStatus()
            m_sLastError = "Error changing password: " & m_oMUGPDACommXML.LastError()
            DoPasswordChange = 1
            Exit Function
        End If
        m_sPassword = sNewPW
        m_oMUGPDADisplayStatus.HideStatus()
        MsgBox("Password changed successfully.", , Me.Text)
        DoPasswordChange = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.Name & ".DoPasswordChange): " & _
                Err.Number & " - " & Err.Description
        DoPasswordChange = 1
    End Function

#End Region

#Region "Login Functions"

    ''' <summary>
    ''' Fills m_sUserName and m_sPassword from the logon dialog. Cancel sets m_bLogonError, so
    ''' Timer1_Tick closes the program without showing "Logon cancelled.".
    ''' </summary>
    Private Function DoLogonDisplay() As Integer
        DoLogonDisplay = 1
        On Error GoTo ErrorHandler
        Dim oUI As MUGPDALogonUI.clsMUGPDALogonUI = _
                New MUGPDALogonUI.clsMUGPDALogonUI
        If oUI.Display2(m_sUserName, m_sPassword) <> True Then
            m_bLogonError = True
            m_sLastError = "Logon cancelled."
            DoLogonDisplay = 1
            Exit Function
        End If
        DoLogonDisplay = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.Name & ".DoLogonDisplay): " & _
                Err.Number & " - " & Err.Description
    End Function

#End Region

    ''' <summary>
    ''' Checks that the server knows this device and has approved it. The results query runs first.
    ''' Only when it fails is a registration request sent, followed by one more query. A registered
    ''' device that is still pending fails with a message naming its machine name and ID.
    ''' </summary>
    Private Function DoDeviceRegistration() As Integer
        On Error GoTo ErrorHandler
        Dim iRet As Integer
        Dim bIsPendingRegLl As Boolean = False
        Dim bIsRegisteredLl As Boolean = False

        DoDeviceRegistration = 1

        bIsPendingRegLl = False
        bIsRegisteredLl = False

        ' A 0 (success) result from FPSRegisterDeviceResults is what marks the device as registered
        ' here. The same call fills bIsPendingRegLl.
        If m_oMUGPDACommXML.FPSRegisterDeviceResults(m_sDeviceId, _
                bIsPendingRegLl) = 0 Then
            bIsRegisteredLl = True
        End If

        ' The device is not yet known to the server, so registration is requested with the
        ' hardware string in two parameters. A true result from FPSRegisterDevice is taken as
        ' failure, and its error text is kept.
        If bIsRegisteredLl = False Then
            If m_oMUGPDACommXML.FPSRegisterDevice(m_sMachineName, _
                    m_oDevice.GetHardware(), m_sUserName, m_sDeviceId, _
                    m_oDevice.GetHardware()) Then
                m_sLastError = m_oMUGPDACommXML.LastError()
                Exit Function
            End If
            If m_oMUGPDACommXML.FPSRegisterDeviceResults(m_sDeviceId, _
                    bIsPendingRegLl) = 0 Then
                bIsRegisteredLl = True
            End If
        End If

        If bIsRegisteredLl = False Then
            m_sLastError = "Device Registration is not complete.  " & _
                    "An unknown error has occurred." & vbCrLf & _
                    "MachineName = " & m_sMachineName & vbCrLf & _
                    "DeviceId = " & m_sDeviceId
            Exit Function
        End If

        ' Pending means the request exists but is not approved, so start-up stops here.
        If bIsRegisteredLl = True And bIsPendingRegLl = True Then
            m_sLastError = "Device Registration is pending.  " & _
                    "This device cannot be used until the registration " & _
                    "is approved." & vbCrLf & _
                    "MachineName = " & m_sMachineName & vbCrLf & _
                    "DeviceId = " & m_sDeviceId
            Exit Function
        End If
        DoDeviceRegistration = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.Name & ".DoDeviceRegistration: " & _
                Err.Number & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Lays out the two buttons and the checkbox inside the working area from GetWorkingDimensions.
    ''' Search starts at 40% of the height and takes 30% of it. Exit fills from 6 below Search to 12
    ''' above the bottom. The checkbox sits halfway into the space above Search. Example with height
    ''' 300, top 0 and width 240: Search is at 120 with height 90 and width 232, Exit is at 216 with
    ''' height 72, and a 20-high checkbox is at 50.
    ''' </summary>
    Private Sub PlaceControls()
        Dim lTop, lLeft, lWidth, lHeight As Long
        Dim oDF As New MUGPDADisplayForm.clsMUGPDADisplayForm
        oDF.GetWorkingDimensions(Me, lTop, lLeft, lHeight, lWidth, _
                InputPanel1)
        btnSearch.Top = lHeight * 0.4
        btnSearch.Left = lLeft + 4
        btnSearch.Width = lWidth - 8
        btnSearch.Height = lHeight * 0.3

        btnExit.Top = btnSearch.Top + btnSearch.Height + 6
        btnExit.Left = btnSearch.Left
        btnExit.Width = btnSearch.Width
        btnExit.Height = lHeight - (btnExit.Top + 12)

        chkTwoFingerSearch.Top = (btnSearch.Top - chkTwoFingerSearch.Height - lTop) / 2
        chkTwoFingerSearch.Left = btnSearch.Left

        btnSearch.Visible = True
        btnExit.Visible = True
        chkTwoFingerSearch.Visible = True

        btnSearch.Refresh()
        btnExit.Refresh()
        chkTwoFingerSearch.Refresh()

        System.Windows.Forms.Application.DoEvents()

    End Sub

#Region "Exit Functions"

    Private Sub btnExit_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles btnExit.Click
        ' Ignored while a search is running. SaveSettings is called on every exit after a successful
        ' logon, and its result is not checked. An exit before one saves nothing.
        If btnExit.Enabled = False Then
            Exit Sub
        End If
        If m_bLoggedOn Then SaveSettings()
        ' The capture object is released before the application exits.
        DeInitFPImportUI()
        System.Windows.Forms.Application.Exit()
    End Sub

#End Region

#Region "Search/Verify Functions"

    ''' <summary>
    ''' Creates the capture object once; later calls reuse it until DeInitFPImportUI clears the
    ''' flag.
    ''' </summary>
    Private Function InitFPImportUI() As Integer
        On Error GoTo ErrorHandler
        InitFPImportUI = 0
        If m_bFPImportUIInited = False Then
            m_oFPImportUI = New MUGPDAImportUI.clsImportUI
            m_bFPImportUIInited = True
        End If
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.Name & ".InitFPImportUI: " & _
                Err.Number & " - " & Err.Description
        InitFPImportUI = 1
    End Function

    ''' <summary>
    ''' Calls DeInit on the capture object and drops it. Errors are ignored, so clean-up always
    ''' reaches the end and returns 0.
    ''' </summary>
    Private Function DeInitFPImportUI() As Integer
        DeInitFPImportUI = 1
        On Error Resume Next
        If Not (m_oFPImportUI Is Nothing) Then
            m_oFPImportUI.DeInit()
            m_oFPImportUI = Nothing
        End If
        m_bFPImportUIInited = False
        DeInitFPImportUI = 0
    End Function

    ''' <summary>
    ''' Runs one capture-and-search cycle. Both buttons are disabled while it runs, which also stops
    ''' key and menu paths that call this handler, and each exit path enables them again. A
    ''' cancelled capture returns quietly, and a failed search can be retried with the same images
    ''' until it succeeds or the user cancels.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles btnSearch.Click
        On Error GoTo ErrorHandler
        Dim iRet As Integer
        Dim sFinger1, sFinger2 As String
        Dim oFingerImage1(), oFingerImage2() As Byte
        Dim iFinger1, iFinger2 As MUGPDAClass.clsFingers.Fingers
        Dim bCaptured As Boolean
        Dim iSearchCount As Integer = 0
        Dim sFields() As String
        Dim sValues() As String
        Dim lFrontImageLength As Long
        Dim oFrontImageByteArray() As Byte

        If btnSearch.Enabled = False Then
            Exit Sub
        End If

        btnSearch.Enabled = False
        btnExit.Enabled = False

        iRet = CaptureFP(sFinger1, oFingerImage1, sFinger2, _
                oFingerImage2, bCaptured)
        If iRet <> 0 Then
            MsgBox(m_sLastError, , Me.Text)
            btnSearch.Enabled = True
            btnExit.Enabled = True
            Exit Sub
        End If
        If bCaptured = False Then
            btnSearch.Enabled = True
            btnExit.Enabled = True
            Exit Sub
        End If

        m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, "Searching")

        Dim oRet As MsgBoxResult = _
                MsgBoxResult.Retry
        iRet = 1
        ' oRet starts at Retry and iRet at 1, so the body runs at least once; each retry reuses
        ' the captured images.
        While iRet <> 0 And _
                oRet = MsgBoxResult.Retry
            iFinger1 = m_oFingers.GetPrintNumber(sFinger1)
            ' A single-finger search still sends a second image: a one-byte placeholder of 255
            ' with the finger set to Unknown.
            If m_iNumFingers < 2 Then
                ReDim oFingerImage2(0)
                oFingerImage2(0) = 255
                iFinger2 = clsFingers.Fingers.Unknown
            Else
                iFinger2 = m_oFingers.GetPrintNumber(sFinger2)
            End If
            iRet = DoSearch(oFingerImage1, iFinger1, oFingerImage2, _
                    iFinger2, sFields, sValues, iSearchCount, _
                    lFrontImageLength, oFrontImageByteArray)
            If iRet <> 0 Then
                m_oMUGPDADisplayStatus.HideStatus()
                oRet = MsgBox(m_sLastError, MsgBoxStyle.RetryCancel, Me.Text)
                If oRet = MsgBoxResult.Retry Then
                    m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, "Searching")
                End If
            End If
        End While
        m_oMUGPDADisplayStatus.HideStatus()
        If iRet <> 0 Then
            btnSearch.Enabled = True
            btnExit.Enabled = True
            Exit Sub
        End If
        ' No hit gives a count of 0 and shows the not-found response; otherwise the first fetched
        ' record is shown.
        If iSearchCount < 1 Then
            Dim oNotFound As MUGPDAFingerVerifyResponse.clsMUGPDAFingerVerifyResponse = _
                    New MUGPDAFingerVerifyResponse.clsMUGPDAFingerVerifyResponse
            oNotFound.Display(MUGPDAFingerVerifyResponse.clsMUGPDAFingerVerifyResponse.FingerVerifyType.NotFound, _
                    False, Nothing)
        Else
            iRet = DisplayRecord(sFields, sValues, iSearchCount, _
                    lFrontImageLength, oFrontImageByteArray)
            If iRet <> 0 Then
                MsgBox(m_sLastError, , Me.Text)
                btnSearch.Enabled = True
                btnExit.Enabled = True
                Exit Sub
            End If
        End If
        btnSearch.Enabled = True
        btnExit.Enabled = True
        Exit Sub
ErrorHandler:
        m_oMUGPDADisplayStatus.HideStatus()
        MsgBox("frmFingerLookup.btnSearch: " & Err.Number & " - " & _
                Err.Description, , Me.Text)
        btnSearch.Enabled = True
        btnExit.Enabled = True
    End Sub

    ''' <summary>
    ''' Wraps CaptureFPLl so the capture object is released after each capture, whether it succeeded
    ''' or not. A zero result with bCaptured False means the user backed out.
    ''' </summary>
    Private Function CaptureFP(ByRef sFinger1 As String, _
            ByRef oFingerImage1() As Byte, _
            ByRef sFinger2 As String, _
            ByRef oFingerImage2() As Byte, _
            ByRef bCaptured As Boolean) As Integer
        CaptureFP = 1
        On Error GoTo ErrorHandler
        Dim bFailed As Boolean
        bFailed = (CaptureFPLl(sFinger1, oFingerImage1, sFinger2, _
                oFingerImage2, bCaptured) <> 0)
        DeInitFPImportUI()
        CaptureFP = bFailed
        Exit Function
ErrorHandler:
        DeInitFPImportUI()
        m_sLastError = "Error (" & Me.Name & ".CaptureFP: " & _
        Err.Number & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Writes the quality settings file, then shows the capture UI for the first finger and, when
    ''' two fingers are configured, for the second. Each display gets the same options and the
    ''' current finger limits. Finger codes chosen in the UI are written back to m_sFingers, so the
    ''' next capture and SaveSettings use them.
    ''' </summary>
    Private Function CaptureFPLl(ByRef sFinger1 As String, _
            ByRef oFingerImage1() As Byte, _
            ByRef sFinger2 As String, _
            ByRef oFingerImage2() As Byte, _
            ByRef bCaptured As Boolean) As Integer
        On Error GoTo ErrorHandler
        Dim bResult As Boolean
        CaptureFPLl = 1
        bCaptured = False
        If WriteFPConfig() <> 0 Then Exit Function
        If InitFPImportUI() <> 0 Then
            Exit Function
        End If
        sFinger1 = m_sFingers(0)
        With m_oFPImportUI
            .Finger = sFinger1
            .LimitFingers = m_bLimitFingers
            .LimitedFingers = m_sLimitedFingers
            .NumLimitedFingers = m_iNumLimitedFingers
            .Local = True
            .KeepAlive = True
            .Compress = False
            .ReturnImageByteArrayToCaller = True
            .ImageType = MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.BMP
            .DisplayType = MUGPDAImportUI.clsImportUI.MUGPDAImportType.MUGPDAImportFingerprint
            bResult = .Display()
        End With
        ' Display returning False is a cancel: the result is 0 and bCaptured stays False.
        If bResult = False Then
            CaptureFPLl = 0
            Exit Function
        End If
        oFingerImage1 = m_oFPImportUI.ImageByteArray
        sFinger1 = m_oFPImportUI.Finger
        ' Keeps the user's choice; switching from RI to LI makes LI the starting finger next time.
        m_sFingers(0) = sFinger1
        If m_iNumFingers > 1 Then
            sFinger2 = m_sFingers(1)
            With m_oFPImportUI
                .Finger = sFinger2
                .LimitFingers = m_bLimitFingers
                .LimitedFingers = m_sLimitedFingers
                .NumLimitedFingers = m_iNumLimitedFingers
                .Local = True
                .KeepAlive = True
                .Compress = False
                .ReturnImageByteArrayToCaller = True
                .ImageType = MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.BMP
                .DisplayType = MUGPDAImportUI.clsImportUI.MUGPDAImportType.MUGPDAImportFingerprint
                bResult = .Display()
            End With
            If bResult = False Then
                CaptureFPLl = 0
                Exit Function
            End If
            oFingerImage2 = m_oFPImportUI.ImageByteArray
            sFinger2 = m_oFPImportUI.Finger
            m_sFingers(1) = sFinger2
        ElseIf m_iNumFingers > 2 Then
            m_sLastError = "Invalid number of fingers in configuration (" & _
                    m_iNumFingers & ")."
            Exit Function
        End If
        bCaptured = True
        CaptureFPLl = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.Name & ".CaptureFPLl: " & _
                Err.Number & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Sends the images, then polls the search status until the server reports it is no longer
    ''' searching. It waits 250 ms before the first poll and 500 ms between polls, and the loop ends
    ''' only when the search completes or a call fails. A hit fetches record 1 with its fields,
    ''' values and front image. No hit sets iCount to 0 and leaves the other outputs unchanged.
    ''' </summary>
    Private Function DoSearch(ByRef oFingerImage1() As Byte, _
            ByVal iFinger1 As MUGPDAClass.clsFingers.Fingers, _
            ByVal oFingerImage2() As Byte, _
            ByVal iFinger2 As MUGPDAClass.clsFingers.Fingers, _
            ByRef sFields() As String, _
            ByRef sValues() As String, ByRef iCount As Integer, _
            ByRef lFrontImageLength As Long, _
            ByRef oFrontImageByteArray() As Byte) As Integer
        On Error GoTo ErrorHandler
        Dim sSearchId As String = String.Empty
        Dim bIsSearching As Boolean = False
        Dim iRet As Integer
        Dim iSearchHit As Integer = 0

        DoSearch = 1

        iRet = m_oMUGPDACommXML.FPSSearch(oFingerImage1, CInt(iFinger1), _
                oFingerImage2, CInt(iFinger2), m_sMachineName, m_sDeviceId, _
                m_sUserName, sSearchId)
        If iRet <> 0 Then
            m_sLastError = m_oMUGPDACommXML.LastError()
            Exit Function
        End If

        System.Threading.Thread.Sleep(250)
        bIsSearching = True
        While bIsSearching = True
            iRet = m_oMUGPDACommXML.FPSSearchStatus(sSearchId, _
                    bIsSearching, iSearchHit)
            If iRet <> 0 Then
                m_sLastError = m_oMUGPDACommXML.LastError()
                Exit Function
            End If
            If bIsSearching = True Then
                System.Threading.Thread.Sleep(500)
            End If
        End While
        If iSearchHit = 0 Then
            iCount = 0
        Else
            iRet = m_oMUGPDACommXML.FPSSearchFetchResult(sSearchId, 1, _
                    sFields, sValues, iCount, oFrontImageByteArray)
            If iRet <> 0 Then
                m_sLastError = m_oMUGPDACommXML.LastError()
                Exit Function
            End If
            lFrontImageLength = GetImageLength(oFrontImageByteArray)
        End If
        DoSearch = 0
        Exit Function
ErrorHandler:
        m_sLastError = "frmFingerLookup.DoSearch: " & Err.Number & " - " & _
                Err.Description
    End Function

    ''' <summary>
    ''' A Nothing array throws on .Length; the catch turns that into 0, so a result with no image
    ''' gives a length of 0.
    ''' </summary>
    Private Function GetImageLength(ByRef oImage() As Byte) As Integer
        Try
            GetImageLength = oImage.Length
        Catch ex As Exception
            GetImageLength = 0
        End Try
    End Function

    ''' <summary>
    ''' Passes the fetched record to the capture UI in its extended finger-lookup mode for display.
    ''' Errors are reported by the message box here rather than by the result, which is 0 on both
    ''' paths.
    ''' </summary>
    Private Function DisplayRecord(ByRef sFields() As String, _
            ByRef sValues() As String, ByRef iCount As Integer, _
            ByVal lFrontImageLength As Long, _
            ByRef oFrontImageByteArray() As Byte) As Integer
        On Error GoTo ErrorHandler
        Dim oCaptureUI As MUGPDACaptureUI.clsMUGPDACaptureUI = _
                New MUGPDACaptureUI.clsMUGPDACaptureUI
        With oCaptureUI
            .Local = False
            .FPSearchHit = False
            .FingerLookup = False
            .FingerLookupEx = True
            .FingerLookupExCount = iCount
            .FingerLookupExFields = sFields
            .FingerLookupExValues = sValues
            .FingerLookupExFrontImageLength = lFrontImageLength
            .FingerLookupExFrontImageByteArray = oFrontImageByteArray
            .Display()
        End With
        Exit Function
ErrorHandler:
        MsgBox("frmFingerLookup.DisplayRecord: " & Err.Number & " - " & _
                Err.Description, , Me.Text)
    End Function

#End Region

#Region "OnKeyDown Handlers"

    ''' <summary>
    ''' Maps hardware keys to Search and Exit. DSVIISC uses F1 and F4. BEU and DAP use F1 or Enter
    ''' for Search and F3 or Escape for Exit. MC75 has only F5, for Search. Other hardware gets no
    ''' keys, and the same handler serves both buttons and the form.
    ''' </summary>
    Private Sub DoKeyDown(ByVal sender As System.Object, _
            ByVal e As System.Windows.Forms.KeyEventArgs)
        If m_oDevice.GetHardware() = "DSVIISC" Then
            If e.KeyCode = Keys.F1 Then
                btnSearch_Click(New Object, New System.EventArgs)
            ElseIf e.KeyCode = Keys.F4 Then
                btnExit_Click(New Object, New System.EventArgs)
            End If
        ElseIf m_oDevice.GetHardware() = "BEU" Or _
                m_oDevice.GetHardware() = "DAP" Then
            If e.KeyCode = Keys.F1 Or _
                    e.KeyCode = Keys.Enter Then
                btnSearch_Click(New Object, New System.EventArgs)
            ElseIf e.KeyCode = Keys.F3 Or _
                    e.KeyCode = Keys.Escape Then
                btnExit_Click(New Object, New System.EventArgs)
            End If
        ElseIf m_oDevice.GetHardware() = "MC75" Then
            If e.KeyCode = Keys.F5 Then
                btnSearch_Click(New Object, New System.EventArgs)
            End If
        End If
    End Sub

    Private Sub btnSearch_KeyDown(ByVal sender As System.Object, _
            ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles btnSearch.KeyDown
        DoKeyDown(sender, e)
    End Sub

    Private Sub btnExit_KeyDown(ByVal sender As System.Object, _
            ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles btnExit.KeyDown
        DoKeyDown(sender, e)
    End Sub

    Private Sub frmFingerLookup_KeyDown(ByVal sender As System.Object, _
            ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles Me.KeyDown
        DoKeyDown(sender, e)
    End Sub

#End Region

#Region "File Output"

    ''' <summary>
    ''' The menu entries reuse the button handlers, so the same Enabled guards apply.
    ''' </summary>
    Private Sub mnuFileSearch_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles mnuFileSearch.Click
        btnSearch_Click(New Object, New System.EventArgs)
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles mnuExit.Click
        btnExit_Click(New Object, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Encodes the text as UTF-8 and writes it through the byte overload; a failure in either
    ''' leaves the text in m_sLastError and returns 1.
    ''' </summary>
    Private Function WriteFile(ByVal sFileName As String, _
            ByRef sFileContents As String) As Integer
        On Error GoTo ErrorHandler
        Dim oFileContentsLl() As Byte
        oFileContentsLl = System.Text.UTF8Encoding.UTF8.GetBytes(sFileContents)
        Return WriteFile(sFileName, oFileContentsLl)
ErrorHandler:
        m_sLastError = "Error (" & Me.Name & ".WriteFile): " & _
                Err.Number & " - " & Err.Description
        Return 1
    End Function

    ''' <summary>
    ''' Creates or truncates the file and writes all the bytes. On failure, the stream is closed if
    ''' it was opened.
    ''' </summary>
    Private Function WriteFile(ByVal sFileName As String, _
            ByRef oFileContents() As Byte) As Integer
        On Error GoTo ErrorHandler
        Dim oFileStr As System.IO.FileStream
        oFileStr = New System.IO.FileStream(sFileName, IO.FileMode.Create, IO.FileAccess.Write)
        oFileStr.Write(oFileContents, 0, oFileContents.Length)
        oFileStr.Flush()
        oFileStr.Close()
        WriteFile = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.Name & ".WriteFile): " & _
                Err.Number & " - " & Err.Description
        If Not oFileStr Is Nothing Then oFileStr.Close()
        WriteFile = 1
    End Function

#End Region

    ''' <summary>
    ''' Keeps m_iNumFingers and m_sFingers in step with the checkbox. Checking adds a second finger
    ''' derived from the first: RT gives RI, RI gives RM, LT gives LI, LI gives LM, and any other
    ''' first finger such as RM gives RI. Unchecking trims the list to the first entry, which ReDim
    ''' Preserve keeps.
    ''' </summary>
    Private Sub chkTwoFingerSearch_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTwoFingerSearch.CheckStateChanged
        If chkTwoFingerSearch.Checked = True Then
            m_iNumFingers = 2
            ReDim Preserve m_sFingers(1)
            If m_sFingers(0) = "RT" Then
                m_sFingers(1) = "RI"
            ElseIf m_sFingers(0) = "RI" Then
                m_sFingers(1) = "RM"
            ElseIf m_sFingers(0) = "LT" Then
                m_sFingers(1) = "LI"
            ElseIf m_sFingers(0) = "LI" Then
                m_sFingers(1) = "LM"
            Else
                m_sFingers(1) = "RI"
            End If

        Else
            m_iNumFingers = 1
            ReDim Preserve m_sFingers(0)
        End If
    End Sub

    ''' <summary>
    ''' Lets the user change the comm URL; an empty entry or Cancel leaves it as it is. A preset
    ''' keyword expands to a fixed URL. The new URL goes to the live comm object at once and is
    ''' saved, with no new logon.
    ''' </summary>
    Private Sub mnuFileChangeServerURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileChangeServerURL.Click
        Dim sCommURLLl As String = m_sCommURL
        sCommURLLl = InputBox("Enter the Server URL for the BrideLor Device Manager Server:" & vbCrLf & _
                vbCrLf & _
                "* The Server URL has been provided to your agency's administrator.", Me.Text, sCommURLLl)
        If sCommURLLl = "" Then
            Exit Sub
        End If
        If sCommURLLl = "presetBugtrack" Then
            sCommURLLl = "https://bugtrack.vendor.example/fps/fps.asmx"
        End If
        m_sCommURL = Trim(sCommURLLl)
        m_oMUGPDACommXML.CommURL = m_sCommURL
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Writes the quality settings from ReadServerSettings before each capture, as lines such as
    ''' "FP Quality Check: False" followed by the two numbers, each -1 when not set.
    ''' </summary>
    Private Function WriteFPConfig() As Integer
        On Error GoTo ErrorHandler
        Dim sFileName As String = m_sPath & m_sFPConfigFileName
        Dim sOut As String = String.Empty
        Dim iRet As Integer
        WriteFPConfig = 1
        sOut = "FP Quality Check: " & m_bFPQualityCheck.ToString() & vbCrLf & _
                "FP Quality Threshold: " & m_iFPQualityThreshold.ToString() & vbCrLf & _
                "FP Quality Minutiae Points: " & m_iFPQualityMinutiaePoints.ToString() & vbCrLf
        iRet = WriteFile(sFileName, sOut)
        If iRet <> 0 Then Exit Function
        WriteFPConfig = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.Name & ".WriteFPConfig: " & _
                Err.Number & " - " & Err.Description
        WriteFPConfig = 1
    End Function

End Class
