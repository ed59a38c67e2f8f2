' Drives a handheld camera to capture a mugshot, saves it as a BMP beside the executable, converts
' it to the requested image type, optionally Huffman-compresses it, and then either keeps the
' bytes for the caller or sends them to the database through the comm class. Callers set the
' properties and call Display, which shows the form modally. Load arms a one-shot timer, and its
' tick runs DisplayInit to set up the camera. The Action button, or the device's left button,
' toggles live capture, and the capture event stores and saves each frame. OK runs SaveMugshot,
' and both OK and Cancel tear down the camera and set the result that Display returns.
Option Strict Off
Option Explicit On
Public Class frmImageImport
	Public Sub New()
		MyBase.New()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
		
	End Sub
	Friend WithEvents m_oMV100 As CrossMatch.Hardware.Handheld.MV100
	''' <summary>
	''' Base path in the assembly's folder, with no extension. Code appends ".BMP" for the raw
	''' capture, "." plus the target extension for the converted file, and ".cmp" after that for the
	''' compressed copy.
	''' </summary>
	Dim m_sFileName As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + "\MUGPDAImage"
  Dim m_sCommURL As String
	Dim m_sSQLServer As String
	Dim m_sDSN As String
	Dim m_sDBUserName As String
	Dim m_sDBPassword As String
	Dim m_sSite As String
	Dim m_sSI_ID As String
	Dim m_sUserName As String
	Dim m_sPassword As String
	Dim m_sTop_D_ID As String
	Dim m_sParent_D_ID As String
	Dim m_sD_ID As String
	''' <summary>
	''' The three R_ID fields start as empty strings, unlike the other ID fields, and are passed to
	''' SaveImage unchanged unless their properties are set.
	''' </summary>
	Dim m_sTop_R_ID As String = ""
	Dim m_sParent_R_ID As String = ""
	Dim m_sR_ID As String = ""
	Dim m_sF_ID As String
	Dim m_sFI_ID As String
  ''' <summary>
  ''' When True, SaveMugshot stores the final bytes in ImageByteArray and does not contact the
  ''' database.
  ''' </summary>
  Dim m_bReturnImageByteArrayToCaller As Boolean
	Dim m_oImageByteArray() As Byte
	Dim m_eImageType As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType
	Dim m_bCompress As Boolean
  Dim m_bLocal As Boolean
	''' <summary>
	''' Guards DeInitCamera so that StopDevice and Uninitialize run only against a device whose
	''' Initialize succeeded.
	''' </summary>
	Dim m_bCameraInited As Boolean
	''' <summary>
	''' Once set, the label's Paint handler redraws m_oCurrentBitmap on every repaint.
	''' </summary>
	Dim m_bImageCaptured As Boolean
	''' <summary>
	''' Bitmap handle taken from the device in the capture handler and reused by DrawBitmap and
	''' SaveBitmap.
	''' </summary>
	Dim m_oCurrentBitmap As IntPtr
	''' <summary>
	''' InputPanel state captured at Load, so Closing can restore it after DisplayInit disables the
	''' panel.
	''' </summary>
	Dim m_bInputPanelEnabled As Boolean
	Dim m_oMUGPDADisplayStatus As New MUGPDADisplayStatus.clsMUGPDADisplayStatus
	''' <summary>
	''' DeInitCamera sets this and InitCamera clears it. While it is True, the capture handler drops
	''' incoming frames, so a late event after teardown does nothing.
	''' </summary>
	Dim m_bCancelled As Boolean = False
	''' <summary>
	''' Every helper that returns an Integer status writes its failure text here, and the caller
	''' shows it in a message box.
	''' </summary>
	Dim m_sLastError As String
	''' <summary>
	''' Result of Display. Only a completed OK path sets True, and Cancel sets False.
	''' </summary>
	Dim m_bOK As Boolean
	Public Property CommURL() As String
        Get
            Return m_sCommURL
        End Get
        Set(ByVal Value As String)
            m_sCommURL = Value
        End Set
    End Property
    Public Property SQLServer() As String
        Get
            Return m_sSQLServer
        End Get
        Set(ByVal Value As String)
            m_sSQLServer = Value
        End Set
    End Property
    Public Property DSN() As String
        Get
            Return m_sDSN
        End Get
        Set(ByVal Value As String)
            m_sDSN = Value
        End Set
    End Property
    Public Property DBUserName() As String
        Get
            Return m_sDBUserName
        End Get
        Set(ByVal Value As String)
            m_sDBUserName = Value
        End Set
    End Property
    Public Property DBPassword() As String
        Get
            Return m_sDBPassword
        End Get
        Set(ByVal Value As String)
            m_sDBPassword = Value
        End Set
    End Property
    Public Property Site() As String
        Get
            Return m_sSite
        End Get
        Set(ByVal Value As String)
            m_sSite = Value
        End Set
    End Property
    Public Property SI_ID() As String
        Get
            Return m_sSI_ID
        End Get
        Set(ByVal Value As String)
            m_sSI_ID = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return m_sUserName
        End Get
        Set(ByVal Value As String)
            m_sUserName = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return m_sPassword
        End Get
        Set(ByVal Value As String)
            m_sPassword = Value
        End Set
    End Property
    Public Property Top_D_ID() As String
        Get
            Return m_sTop_D_ID
        End Get
        Set(ByVal Value As String)
            m_sTop_D_ID = Value
        End Set
    End Property
    Public Property Parent_D_ID() As String
        Get
            Return m_sParent_D_ID
        End Get
        Set(ByVal Value As String)
            m_sParent_D_ID = Value
        End Set
    End Property
    Public Property D_ID() As String
        Get
            Return m_sD_ID
        End Get
        Set(ByVal Value As String)
            m_sD_ID = Value
        End Set
    End Property
    Public Property Top_R_ID() As String
        Get
            Return m_sTop_R_ID
        End Get
        Set(ByVal Value As String)
            m_sTop_R_ID = Value
        End Set
    End Property
    Public Property Parent_R_ID() As String
        Get
            Return m_sParent_R_ID
        End Get
        Set(ByVal Value As String)
            m_sParent_R_ID = Value
        End Set
    End Property
    Public Property R_ID() As String
        Get
            Return m_sR_ID
        End Get
        Set(ByVal Value As String)
            m_sR_ID = Value
        End Set
    End Property
    Public Property F_ID() As String
        Get
            Return m_sF_ID
        End Get
        Set(ByVal Value As String)
            m_sF_ID = Value
        End Set
    End Property
    Public Property FI_ID() As String
        Get
            Return m_sFI_ID
        End Get
        Set(ByVal Value As String)
            m_sFI_ID = Value
        End Set
    End Property
    Public Property ReturnImageByteArrayToCaller() As Boolean
        Get
            Return m_bReturnImageByteArrayToCaller
        End Get
        Set(ByVal Value As Boolean)
            m_bReturnImageByteArrayToCaller = Value
        End Set
    End Property
    Public Property ImageByteArray() As Byte()
        Get
            Return m_oImageByteArray
        End Get
        Set(ByVal Value() As Byte)
            m_oImageByteArray = Value
        End Set
    End Property
    Public Property ImageType() As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType
        Get
            Return m_eImageType
        End Get
        Set(ByVal Value As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType)
            m_eImageType = Value
        End Set
    End Property
    Public Property Compress() As Boolean
        Get
            Return m_bCompress
        End Get
        Set(ByVal Value As Boolean)
            m_bCompress = Value
        End Set
    End Property
    Public Property Local() As Boolean
        Get
            Return m_bLocal
        End Get
        Set(ByVal Value As Boolean)
            m_bLocal = Value
        End Set
    End Property
    ''' <summary>
    ''' Blocks until the form closes, so all properties must be set before this call. The return
    ''' value shows whether an image was saved or returned.
    ''' </summary>
    Public Function Display() As Boolean
        Me.ShowDialog()
        Return m_bOK
    End Function

    ''' <summary>
    ''' DisplayInit is deferred to a 10 ms timer, so the slow camera setup runs from the message
    ''' loop after Load has returned.
    ''' </summary>
    Private Sub frmImageImport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_bInputPanelEnabled = InputPanel1.Enabled
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim lRetVal As Integer
        ' The timer is disabled first, which makes the tick fire only once. After a failure, only
        ' Cancel is re-enabled, which lets the user leave the form.
        Timer1.Enabled = False
        lRetVal = DisplayInit()
        If lRetVal <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OKOnly, Me.Text)
            btnCancel.Enabled = True
        End If
    End Sub

	''' <summary>
	''' Returns 0 on success and 1 on any failure. The result is preset to 1, so every early Exit
	''' reports failure, and each exit path hides the status window it opened.
	''' </summary>
	Private Function DisplayInit() As Integer
		Dim lRetVal As Integer
		On Error GoTo ErrorHandler
		DisplayInit = 1
    m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, "Initializing")
		m_bCameraInited = False
		m_bImageCaptured = False
    InputPanel1.Enabled = False
		lRetVal = DisableButtons()
		If lRetVal <> 0 Then
      m_oMUGPDADisplayStatus.HideStatus()
			Exit Function
		End If
		' One retry is allowed: a failed InitCamera is torn down and attempted again. Only a
		' second failure is reported, with the inner message prefixed.
		lRetVal = InitCamera()
		If lRetVal <> 0 Then
      DeInitCamera()
      lRetVal = InitCamera()
      If lRetVal <> 0 Then
        m_oMUGPDADisplayStatus.HideStatus()
        m_sLastError = "Mugshot Camera Initialization failed - " & vbCrLf & vbCrLf & m_sLastError
        Exit Function
      End If
		End If
		lRetVal = EnableButtons()
		If lRetVal <> 0 Then
      m_oMUGPDADisplayStatus.HideStatus()
			Exit Function
		End If
    m_oMUGPDADisplayStatus.HideStatus()
		DisplayInit = 0
		Exit Function
ErrorHandler:
    m_oMUGPDADisplayStatus.HideStatus()
		m_sLastError = "frmImageImport.DisplayInit: " & Err.Number & " - " & Err.Description
	End Function

	Private Function DisableButtons() As Integer
		On Error GoTo ErrorHandler
		DisableButtons = 1
		btnAction.Enabled = False
		btnOK.Enabled = False
		btnCancel.Enabled = False
		DisableButtons = 0
		Exit Function
ErrorHandler:
		m_sLastError = "frmImageImport.DisableButtons: " & Err.Number & " - " & Err.Description
	End Function

	''' <summary>
	''' OK is left disabled here. It becomes enabled only once a frame has been captured, so OK
	''' cannot save before an image exists.
	''' </summary>
	Private Function EnableButtons() As Integer
		On Error GoTo ErrorHandler
		EnableButtons = 1
		btnAction.Text = "Live"
		btnAction.Enabled = True
		btnCancel.Enabled = True
		EnableButtons = 0
		Exit Function
ErrorHandler:
		m_sLastError = "frmImageImport.EnableButtons: " & Err.Number & " - " & Err.Description
	End Function

	''' <summary>
	''' Creates a fresh device object on each call, so the retry in DisplayInit replaces the one
	''' from the failed attempt. If Initialize returns False, m_bCameraInited stays False.
	''' </summary>
	Private Function InitCamera() As Integer
		On Error GoTo ErrorHandler
		InitCamera = 1
		m_oMV100 = New CrossMatch.Hardware.Handheld.MV100
		m_oMV100.Parent = Me
		If m_oMV100.Initialize() = False Then
			m_sLastError = "frmImageImport.InitCamera: Error while initializing the camera - please reboot if the problem persists."
			Exit Function
		End If
		' A new camera starts uncancelled; the teardown before a retry had set the flag.
		m_bCancelled = False
		m_oMV100.Source = CrossMatch.Hardware.Handheld.CaptureSource.GrayIndex
		m_oMV100.MugShotLabel(lblImageDisplay)
		' Set only after all setup succeeds, so a partial setup is not torn down by DeInitCamera.
		m_bCameraInited = True
		InitCamera = 0
		Exit Function
ErrorHandler:
		m_sLastError = "frmImageImport.InitCamera: Error while initializing the camera - please reboot if the problem persists." & vbCrLf & vbCrLf & Err.Number & " - " & Err.Description
	End Function

	''' <summary>
	''' Sets the cancel flag before anything else, so frames are ignored even if teardown raises an
	''' error. A live capture is stopped before Uninitialize. Repeated calls after the first only
	''' set the flag again.
	''' </summary>
	Private Function DeInitCamera() As Integer
		On Error GoTo ErrorHandler
		DeInitCamera = 1
		m_bCancelled = True
		If m_bCameraInited Then
			If m_oMV100.IsCapturing Then
				m_oMV100.StopDevice()
			End If
			m_oMV100.Uninitialize()
			m_bCameraInited = False
		End If
		DeInitCamera = 0
		Exit Function
ErrorHandler:
		m_sLastError = "frmImageImport.DeInitCamera: Error while deinitializing the camera - please reboot if the problem persists." & vbCrLf & vbCrLf & Err.Number & " - " & Err.Description
	End Function
	
	''' <summary>
	''' Toggles between live and frozen using IsCapturing. While live, the button reads Freeze, and
	''' OK and Cancel are disabled so the form cannot close mid-capture. The capture handler
	''' re-enables them. If Capture returns False, the button returns to the Live state with OK
	''' still disabled.
	''' </summary>
	Private Function DoAction() As Integer
		On Error GoTo ErrorHandler
    DoAction = 1
		' While live, pressing the button stops the device. Otherwise capture starts with the
		' configured Source in MugShot bitmap mode.
		If m_oMV100.IsCapturing Then
			m_oMV100.StopDevice()
		Else
			btnAction.Text = "Freeze"
			btnOK.Enabled = False
			btnCancel.Enabled = False
			If m_oMV100.Capture(m_oMV100.Source, CrossMatch.Hardware.Handheld.BitmapMode.MugShot) = False Then
				m_sLastError = "Unspecified Device Error - please try again."
				btnAction.Text = "Live"
				btnCancel.Enabled = True
				Exit Function
			End If
		End If
    DoAction = 0
    Exit Function
ErrorHandler:
    m_oMUGPDADisplayStatus.HideStatus()
    ' The message names btnAction_Click because DoAction does the work of that handler.
    m_sLastError = "frmImageImport.btnAction_Click: " & Err.Number & " - " & Err.Description
	End Function

    ''' <summary>
    ''' The Enabled check matters because the hardware button handler calls this method directly,
    ''' and that direct call would bypass a disabled control.
    ''' </summary>
    Private Sub btnAction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAction.Click
        Dim lRetVal As Integer
        On Error GoTo ErrorHandler
        If btnAction.Enabled = False Then
            Exit Sub
        End If
        lRetVal = DoAction()
        If lRetVal <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OKOnly, Me.Text)
            Exit Sub
        End If
        Exit Sub
ErrorHandler:
        MsgBox("frmImageImport.btnAction_Click: " & Err.Number & " - " & Err.Description, vbOKOnly, Me.Text)
    End Sub

    ''' <summary>
    ''' Only the Left hardware button is mapped, and it acts like the Action button. Middle and
    ''' Right are accepted and ignored.
    ''' </summary>
    Private Sub m_oMV100_OnButtonPressed(ByVal sender As Object, ByVal e As CrossMatch.Hardware.Handheld.ButtonEventArgs) Handles m_oMV100.OnButtonPressed
        On Error GoTo ErrorHandler
        Select Case e.Direction
            Case CrossMatch.Hardware.Handheld.ButtonDirection.Left
                btnAction_Click(New Object, New System.EventArgs)
            Case CrossMatch.Hardware.Handheld.ButtonDirection.Middle
            Case CrossMatch.Hardware.Handheld.ButtonDirection.Right
        End Select
        Exit Sub
ErrorHandler:
        MsgBox("frmImageImport.m_oMV100_OnButtonPressed: " & Err.Number & " - " & Err.Description, vbOKOnly, Me.Text)
    End Sub

	''' <summary>
	''' Runs for each mugshot the device delivers. It keeps the bitmap handle, draws it, and writes
	''' a new BMP file. It then restores the Live state with OK and Cancel enabled, so the user can
	''' accept the frame or go live again.
	''' </summary>
	Private Sub m_oMV100_OnMugShotCaptured(ByVal sender As Object, ByVal e As CrossMatch.Hardware.Handheld.ImageEventArgs) Handles m_oMV100.OnMugShotCaptured
		On Error GoTo ErrorHandler
		If m_bCancelled Then
			Exit Sub
		End If
    m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, "Processing")
		System.Threading.Thread.Sleep(250)
    m_oMUGPDADisplayStatus.HideStatus()
    m_oCurrentBitmap = m_oMV100.CurrentBitmap
    m_bImageCaptured = True

    m_oMV100.DrawBitmap(m_oCurrentBitmap)
    ' The old BMP is deleted before saving. If SaveBitmap then fails to write, no stale file
    ' remains, and WriteCameraImageToFile reports the missing file.
    If System.IO.File.Exists(m_sFileName & ".BMP") Then
      System.IO.File.Delete(m_sFileName & ".BMP")
    End If
    CrossMatch.Hardware.Handheld.MV100.SaveBitmap(m_sFileName & ".BMP", m_oCurrentBitmap)
    btnAction.Text = "Live"
    btnOK.Enabled = True
    btnCancel.Enabled = True
    Exit Sub
ErrorHandler:
    MsgBox("frmImageImport.m_oMV100_OnMugShotCaptured: " & Err.Number & " - " & Err.Description, vbOKOnly, Me.Text)
  End Sub
  ''' <summary>
  ''' Draws the captured bitmap onto the label on each repaint.
  ''' </summary>
  Private Sub lblImageDisplay_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblImageDisplay.Paint
    ' This is to work-around the image fading issue
    If m_bImageCaptured Then
      m_oMV100.DrawBitmap(m_oCurrentBitmap)
    End If
  End Sub
	''' <summary>
	''' Teardown failure is shown but does not stop the close, so Cancel always exits with Display
	''' returning False once the handler gets this far.
	''' </summary>
	Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		Dim lRetVal As Integer
		On Error GoTo ErrorHandler
		If btnCancel.Enabled = False Then
			Exit Sub
		End If
		lRetVal = DeInitCamera()
		If lRetVal <> 0 Then
			MsgBox(m_sLastError, MsgBoxStyle.OKOnly, Me.Text)
		End If
		m_bOK = False
		Me.Close()
		Exit Sub
ErrorHandler:
		MsgBox("frmImageImport.btnCancel_Click: " & Err.Number & " - " & Err.Description, vbOKOnly, Me.Text)
	End Sub

	''' <summary>
	''' If SaveMugshot fails, the form stays open and m_bOK is unchanged. By that point SaveMugshot
	''' may already have run DeInitCamera.
	''' </summary>
	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
		Dim lRetVal As Integer
		On Error GoTo ErrorHandler
		If btnOK.Enabled = False Then
			Exit Sub
		End If
		lRetVal = SaveMugshot()
		If lRetVal <> 0 Then
			MsgBox(m_sLastError, MsgBoxStyle.OKOnly, Me.Text)
			Exit Sub
		End If
		' SaveMugshot normally has already deinitialized the camera. This call then finds
		' m_bCameraInited False and only sets the cancel flag.
		lRetVal = DeInitCamera()
		If lRetVal <> 0 Then
			MsgBox(m_sLastError, MsgBoxStyle.OKOnly, Me.Text)
		End If
		m_bOK = True
		Me.Close()
		Exit Sub
ErrorHandler:
		MsgBox("frmImageImport.btnOK_Click: " & Err.Number & " - " & Err.Description, vbOKOnly, Me.Text)
	End Sub
	''' <summary>
	''' Writes nothing. It checks that the BMP saved by the capture handler exists and returns 1
	''' with a message if it does not.
	''' </summary>
	Private Function WriteCameraImageToFile() As Integer
		On Error GoTo ErrorHandler
		WriteCameraImageToFile = 1
    If System.IO.File.Exists(m_sFileName & ".BMP") = False Then
      m_oMUGPDADisplayStatus.HideStatus()
			m_sLastError = "Bmp writing failed.  Bmp file does not exist."
			Exit Function
		End If
		WriteCameraImageToFile = 0
		Exit Function
ErrorHandler:
		m_sLastError = "frmImageImport.WriteCameraImageToFile: " & Err.Number & " - " & Err.Description
	End Function
	''' <summary>
	''' Pipeline that confirms the BMP, releases the camera, converts BMP to the target type,
	''' optionally compresses, reads the result into memory, and either keeps it or sends it.
	''' Example: if the extension is "JPG" and Compress is True, MUGPDAImage.BMP becomes
	''' MUGPDAImage.JPG, then MUGPDAImage.JPG.cmp, and the .cmp bytes are used.
	''' </summary>
	Private Function SaveMugshot() As Integer
		Dim lRetVal As Integer
		Dim oImageConvert As New MUGPDAImageConvert.clsMUGPDAImageConvert
		Dim oHuffman As New MUGPDAHuffman.clsMUGPDAHuffman
		Dim oFileStream As System.IO.FileStream
		Dim oByteArray() As Byte
		On Error GoTo ErrorHandler
		SaveMugshot = 1
		Dim sFriendlyFileExtension As String = oImageConvert.GetImageTypeFileExtension(m_eImageType)
		' Any existing target file is deleted so the later existence check proves that this
		' conversion produced it. For BMP the target is the capture itself, so it is kept.
		If UCase(sFriendlyFileExtension) <> "BMP" Then
      If System.IO.File.Exists(m_sFileName & "." & sFriendlyFileExtension) Then
        System.IO.File.Delete(m_sFileName & "." & sFriendlyFileExtension)
      End If
		End If
    m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, "Saving Image")
		lRetVal = WriteCameraImageToFile()
		If lRetVal <> 0 Then
      m_oMUGPDADisplayStatus.HideStatus()
			Exit Function
		End If
    ' The camera is released before conversion. A teardown error is shown but does not abort the
    ' save.
    lRetVal = DeInitCamera()
    If lRetVal <> 0 Then
      MsgBox(m_sLastError, MsgBoxStyle.OKOnly, Me.Text)
    End If
    m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, "Processing Image")
    ' The source is always the BMP capture. The conversion writes a file named from the same base
    ' path with the target type's extension.
    lRetVal = oImageConvert.ConvertImage(m_sFileName, MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.BMP, m_eImageType, 0, 0, 0, 0, 0)
    If lRetVal <> 0 Then
      m_oMUGPDADisplayStatus.HideStatus()
      m_sLastError = oImageConvert.LastError()
      Exit Function
    End If
    ' Conversion is accepted only when both the return code is 0 and the output file exists.
    If System.IO.File.Exists(m_sFileName & "." & sFriendlyFileExtension) = False Then
      m_oMUGPDADisplayStatus.HideStatus()
      m_sLastError = sFriendlyFileExtension & " conversion failed.  " & sFriendlyFileExtension & " file does not exist."
      Exit Function
    End If
    If m_bCompress Then
      m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, "Compressing Image")
      ' The encoded output goes to a separate ".cmp" file, and the uncompressed file is left in
      ' place.
      lRetVal = oHuffman.EncodeFile(m_sFileName & "." & sFriendlyFileExtension, m_sFileName & "." & sFriendlyFileExtension & ".cmp")
      If lRetVal <> 0 Then
        m_oMUGPDADisplayStatus.HideStatus()
        m_sLastError = oHuffman.LastError()
        Exit Function
      End If
      If System.IO.File.Exists(m_sFileName & "." & sFriendlyFileExtension & ".cmp") = False Then
        m_oMUGPDADisplayStatus.HideStatus()
        m_sLastError = "Image Compression failed.  Compressed file does not exist."
        Exit Function
      End If
    End If
    If m_bCompress Then
      ' The compressed file is read when Compress is set, and the converted file otherwise.
      oFileStream = New System.IO.FileStream(m_sFileName & "." & sFriendlyFileExtension & ".cmp", IO.FileMode.Open, IO.FileAccess.Read)
    Else
      oFileStream = New System.IO.FileStream(m_sFileName & "." & sFriendlyFileExtension, IO.FileMode.Open, IO.FileAccess.Read)
    End If
    ' The array is sized to the file length, so a 2048-byte file gives indices 0 to 2047, and a
    ' single Read fills it.
    ReDim oByteArray(oFileStream.Length - 1)
    oFileStream.Read(oByteArray, 0, oFileStream.Length)
    oFileStream.Close()
    ' The ElseIf covers every remaining case, so exactly one branch runs: keep the bytes, or send
    ' them.
    If m_bReturnImageByteArrayToCaller Then
      m_oImageByteArray = oByteArray
    ElseIf Not m_bReturnImageByteArrayToCaller Then
      m_oMUGPDADisplayStatus.DisplayStatus(Me.Text, "Sending Image to Database")
      Dim oMUGPDACommXML As New MUGPDACommXML.clsMUGPDACommXML
      With oMUGPDACommXML
        .CommURL = m_sCommURL
        .SQLServer = m_sSQLServer
        .DSN = m_sDSN
        .DBUserName = m_sDBUserName
        .DBPassword = m_sDBPassword
        ' The extension and compress flag are sent with the bytes, so the stored record shows the
        ' format and whether the payload is Huffman-encoded.
        lRetVal = .SaveImage(m_sSite, _
        m_sSI_ID, _
        m_sUserName, _
        m_sTop_D_ID, _
        m_sParent_D_ID, _
        m_sD_ID, _
        m_sTop_R_ID, _
        m_sParent_R_ID, _
        m_sR_ID, _
        m_sF_ID, _
        m_sFI_ID, _
        sFriendlyFileExtension, _
        m_bCompress, _
        oByteArray)
      End With
      If lRetVal <> 0 Then
        m_oMUGPDADisplayStatus.HideStatus()
        m_sLastError = oMUGPDACommXML.LastError()
        Exit Function
      End If
    End If
    m_oMUGPDADisplayStatus.HideStatus()
    SaveMugshot = 0
    Exit Function
ErrorHandler:
    m_oMUGPDADisplayStatus.HideStatus()
    ' Closes the stream if the error happened after the file was opened, so the file is not left
    ' locked for the next attempt.
    If Not oFileStream Is Nothing Then oFileStream.Close()
    m_sLastError = "frmImageImport.SaveMugshot: " & Err.Number & " - " & Err.Description
	End Function

	''' <summary>
	''' Restores the InputPanel state that Load recorded. This runs for OK, Cancel, and any other
	''' close.
	''' </summary>
	Private Sub frmImageImport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    InputPanel1.Enabled = m_bInputPanelEnabled
  End Sub
End Class
