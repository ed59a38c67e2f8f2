''' <summary>
''' Runs a modal dialog that drives a handheld capture device to take one fingerprint image at a
''' time and lets the user pick which finger was printed. The result is either handed back to the
''' caller as bytes or enrolled through an XML comm object. The caller sets the connection, ID and
''' mode properties and then calls Display, which blocks in ShowDialog and returns m_bOK. Load
''' starts a one-shot timer whose tick runs DisplayInit, so setup begins only after Load has
''' returned, and captures arrive later through the device's events. OK runs SaveFingerprint, which
''' writes a BMP, converts it to ImageType, optionally compresses it and reads the finished file
''' back into memory. Each helper reports failure by returning 1 with its text in m_sLastError, and
''' the event handlers show that text in a message box.
''' </summary>
Public Class frmFingerImport
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

#Region "CONSTANTS"
    ''' <summary>
    ''' Ends with a backslash so the file names below can be appended directly; all working files
    ''' are written next to the executing assembly.
    ''' </summary>
    Private m_sPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\"
    ''' <summary>
    ''' Base name without an extension. Each step appends its own suffix, such as
    ''' RENSAFENFinger.bmp, RENSAFENFinger.&lt;ext&gt; and RENSAFENFinger.&lt;ext&gt;.cmp. Field
    ''' initializers run in declaration order, so m_sPath must stay declared above this line.
    ''' </summary>
    Private m_sFileName As String = m_sPath & "RENSAFENFinger"
#End Region
#Region "MEMBER VARIABLES"

    Private m_sCommURL As String
    Private m_sSQLServer As String
    Private m_sDSN As String
    Private m_sDBUserName As String
    Private m_sDBPassword As String
    Private m_sSite As String
    Private m_sSI_ID As String
    Private m_sUserName As String
    Private m_sPassword As String
    Private m_sTop_D_ID As String
    Private m_sParent_D_ID As String
    Private m_sD_ID As String
    ''' <summary>
    ''' These three start as empty strings rather than Nothing, so EnrollFingerprint receives ""
    ''' when the caller never sets them.
    ''' </summary>
    Private m_sTop_R_ID As String = ""
    Private m_sParent_R_ID As String = ""
    Private m_sR_ID As String = ""
    Private m_sF_ID As String
    Private m_sFI_ID As String
    ''' <summary>
    ''' Selects the mode. When True, SaveFingerprint fills ImageByteArray and Finger and sends
    ''' nothing. When False, it enrolls the print and the OK button is relabelled Save after each
    ''' capture.
    ''' </summary>
    Private m_bReturnImageByteArrayToCaller As Boolean
    Private m_oImageByteArray As Byte()
    Private m_eImageType As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType
    Private m_sFinger As String
    Private m_bCompress As Boolean
    Private m_bLocal As Boolean
    Private m_bLimitFingers As Boolean = False
    Private m_sLimitedFingers As String()
    Private m_iNumLimitedFingers As Integer = 0

    ''' <summary>
    ''' Set only when InitCamera fully succeeds; DeInitCamera checks it so the device is stopped and
    ''' uninitialized only after a successful initialization.
    ''' </summary>
    Private m_bCameraInited As Boolean
    ''' <summary>
    ''' Becomes True only in the capture event. RepaintFingerprint draws nothing until then, and in
    ''' return mode btnOK_Click saves only once it is set.
    ''' </summary>
    Private m_bImageCaptured As Boolean
    ''' <summary>
    ''' Handle taken from the device after a capture; the same handle is redrawn on repaint and
    ''' written out by WriteCameraImageToFile.
    ''' </summary>
    Private m_oCurrentBitmap As IntPtr = Nothing
    ''' <summary>
    ''' Remembers the input panel state from Load, before DisplayInit disables the panel, so the
    ''' Closing handler can restore it.
    ''' </summary>
    Private m_bInputPanelEnabled As Boolean

    Private m_oRENSAFENDisplayStatus As MUGPDADisplayStatus.clsMUGPDADisplayStatus = New MUGPDADisplayStatus.clsMUGPDADisplayStatus

    ''' <summary>
    ''' Shared error channel. A helper that returns 1 stores its message here, and the caller shows
    ''' it or prefixes it with more context.
    ''' </summary>
    Private m_sLastError As String
    ''' <summary>
    ''' Value returned by Display. It is assigned only by the OK and Cancel handlers before they
    ''' call Close.
    ''' </summary>
    Private m_bOK As Boolean
    ''' <summary>
    ''' Becomes True only after EnrollFingerprint succeeds. It is the dialog result in enroll mode,
    ''' so closing by OK or Cancel still reports success if any print was enrolled during the
    ''' session.
    ''' </summary>
    Private m_bPrintsSaved As Boolean
#End Region

#Region "PROPERTIES"
    Public Property CommURL() As String
        Get
            CommURL = m_sCommURL
        End Get
        Set(ByVal Value As String)
            m_sCommURL = Value
        End Set
    End Property

    Public Property SQLServer() As String
        Get
            SQLServer = m_sSQLServer
        End Get
        Set(ByVal Value As String)
            m_sSQLServer = Value
        End Set
    End Property

    Public Property DSN() As String
        Get
            DSN = m_sDSN
        End Get
        Set(ByVal Value As String)
            m_sDSN = Value
        End Set
    End Property

    Public Property DBUserName() As String
        Get
            DBUserName = m_sDBUserName
        End Get
        Set(ByVal Value As String)
            m_sDBUserName = Value
        End Set
    End Property

    Public Property DBPassword() As String
        Get
            DBPassword = m_sDBPassword
        End Get
        Set(ByVal Value As String)
            m_sDBPassword = Value
        End Set
    End Property

    Public Property Site() As String
        Get
            Site = m_sSite
        End Get
        Set(ByVal Value As String)
            m_sSite = Value
        End Set
    End Property

    Public Property SI_ID() As String
        Get
            SI_ID = m_sSI_ID
        End Get
        Set(ByVal Value As String)
            m_sSI_ID = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = m_sUserName
        End Get
        Set(ByVal Value As String)
            m_sUserName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Password = m_sPassword
        End Get
        Set(ByVal Value As String)
            m_sPassword = Value
        End Set
    End Property

    Public Property Top_D_ID() As String
        Get
            Top_D_ID = m_sTop_D_ID
        End Get
        Set(ByVal Value As String)
            m_sTop_D_ID = Value
        End Set
    End Property

    Public Property Parent_D_ID() As String
        Get
            Parent_D_ID = m_sParent_D_ID
        End Get
        Set(ByVal Value As String)
            m_sParent_D_ID = Value
        End Set
    End Property

    Public Property D_ID() As String
        Get
            D_ID = m_sD_ID
        End Get
        Set(ByVal Value As String)
            m_sD_ID = Value
        End Set
    End Property

    Public Property Top_R_ID() As String
        Get
            Top_R_ID = m_sTop_R_ID
        End Get
        Set(ByVal Value As String)
            m_sTop_R_ID = Value
        End Set
    End Property

    Public Property Parent_R_ID() As String
        Get
            Parent_R_ID = m_sParent_R_ID
        End Get
        Set(ByVal Value As String)
            m_sParent_R_ID = Value
        End Set
    End Property

    Public Property R_ID() As String
        Get
            R_ID = m_sR_ID
        End Get
        Set(ByVal Value As String)
            m_sR_ID = Value
        End Set
    End Property

    Public Property F_ID() As String
        Get
            F_ID = m_sF_ID
        End Get
        Set(ByVal Value As String)
            m_sF_ID = Value
        End Set
    End Property

    Public Property FI_ID() As String
        Get
            FI_ID = m_sFI_ID
        End Get
        Set(ByVal Value As String)
            m_sFI_ID = Value
        End Set
    End Property

    Public Property ReturnImageByteArrayToCaller() As Boolean
        Get
            ReturnImageByteArrayToCaller = m_bReturnImageByteArrayToCaller
        End Get
        Set(ByVal Value As Boolean)
            m_bReturnImageByteArrayToCaller = Value
        End Set
    End Property

    ''' <summary>
    ''' In return mode SaveFingerprint stores here the bytes of the converted file, or of the .cmp
    ''' file when Compress is set.
    ''' </summary>
    Public Property ImageByteArray() As Byte()
        Get
            ImageByteArray = m_oImageByteArray
        End Get
        Set(ByVal Value As Byte())
            m_oImageByteArray = Value
        End Set
    End Property

    ''' <summary>
    ''' Target format for the saved print. Its file extension names the converted file and is also
    ''' sent with the enrollment.
    ''' </summary>
    Public Property ImageType() As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType
        Get
            ImageType = m_eImageType
        End Get
        Set(ByVal Value As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType)
            m_eImageType = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, the converted file is encoded into a .cmp file and those bytes are returned or
    ''' sent instead of the plain converted file.
    ''' </summary>
    Public Property Compress() As Boolean
        Get
            Compress = m_bCompress
        End Get
        Set(ByVal Value As Boolean)
            m_bCompress = Value
        End Set
    End Property

    Public Property Local() As Boolean
        Get
            Local = m_bLocal
        End Get
        Set(ByVal Value As Boolean)
            m_bLocal = Value
        End Set
    End Property

    ''' <summary>
    ''' On entry, the code preselected in the finger list, where blank means RI. After a successful
    ''' save in return mode, it is overwritten with the code the user chose.
    ''' </summary>
    Public Property Finger() As String
        Get
            Finger = m_sFinger
        End Get
        Set(ByVal Value As String)
            m_sFinger = Value
        End Set
    End Property

    Public Property LimitFingers() As Boolean
        Get
            LimitFingers = m_bLimitFingers
        End Get
        Set(ByVal Value As Boolean)
            m_bLimitFingers = Value
        End Set
    End Property

    Public Property LimitedFingers() As String()
        Get
            LimitedFingers = m_sLimitedFingers
        End Get
        Set(ByVal Value As String())
            m_sLimitedFingers = Value
        End Set
    End Property

    Public Property NumLimitedFingers() As Integer
        Get
            NumLimitedFingers = m_iNumLimitedFingers
        End Get
        Set(ByVal Value As Integer)
            m_iNumLimitedFingers = Value
        End Set
    End Property

#End Region

#Region "METHODS"
    ''' <summary>
    ''' ShowDialog blocks until the form closes; the button handlers set m_bOK before Close, so the
    ''' value read here is the final outcome. If the form closes any other way, m_bOK keeps its
    ''' previous value, which is False on a fresh form.
    ''' </summary>
    Public Function Display() As Boolean
        Me.ShowDialog()
        Display = m_bOK
    End Function

#End Region
#Region "TIMERS"


    Private Sub frmFingerImport_Load( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles MyBase.Load

        ' Read here, before DisplayInit sets Enabled to False, so the original state survives for
        ' the Closing handler.
        m_bInputPanelEnabled = InputPanel1.Enabled

        ' A 10 ms one-shot timer defers initialization until after Load has returned, so the
        ' camera setup in DisplayInit runs from the message loop instead of inside Load.
        Me.Timer1.Interval = 10
        Me.Timer1.Enabled = True


    End Sub

    Private Sub Timer1_Tick( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim iRet As Integer

        ' Stopped first so the tick body runs only once; a second run would repeat the camera
        ' setup.
        Me.Timer1.Enabled = False


        iRet = Me.DisplayInit

        ' On failure only Cancel is re-enabled, giving the user a way to close. Action, OK and the
        ' finger list stay disabled from DisableButtons.
        If iRet <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            Me.btnCancel.Enabled = True
            Exit Sub
        End If

    End Sub
#End Region

#Region "INITIALIZATION METHODS"
    ''' <summary>
    ''' Performs the steps in a fixed order: show status, reset the capture flags, hide the input
    ''' panel, lay out controls, lock the inputs, fill the finger list, preselect a finger, start
    ''' the camera with one retry, then unlock the inputs. Any failure hides the status box and
    ''' returns 1 with m_sLastError set; success returns 0.
    ''' </summary>
    Private Function DisplayInit() As Integer
        On Error GoTo ErrorHandler

        Dim iIndex As Integer
        Dim oCode As MUGPDAClass.clsCode
        Dim sFinger As String
        Dim iRet As Integer

        m_oRENSAFENDisplayStatus.DisplayStatus(Me.Text, "Initializing")

        m_bCameraInited = False
        m_bImageCaptured = False

        InputPanel1.Enabled = False

        PlaceControls()

        iRet = Me.DisableButtons

        If iRet <> 0 Then
            m_oRENSAFENDisplayStatus.HideStatus()
            Return 1
        End If

        iRet = Me.FillFingerprintFieldLocal

        If iRet <> 0 Then
            m_oRENSAFENDisplayStatus.HideStatus()
            Return 1
        End If

        sFinger = m_sFinger
        ' A blank Finger property falls back to the right index code.
        If sFinger = "" Then sFinger = "RI"

        ' Clears the selection first, so an unknown code such as "XX" leaves nothing selected and
        ' SaveFingerprint later asks the user to choose a finger.
        cboFinger.SelectedIndex = -1

        ' Linear search of the list items, which are the clsCode objects built by
        ' FillFingerprintFieldLocal, comparing Code; the first match is selected.
        For iIndex = 0 To cboFinger.Items.Count - 1
            oCode = cboFinger.Items.Item(iIndex)
            If oCode.Code = sFinger Then
                cboFinger.SelectedIndex = iIndex
                Exit For
            End If
        Next

        ' If the first attempt fails, DeInitCamera is called and InitCamera runs again, creating a
        ' fresh device object. Only a second failure aborts initialization.
        iRet = Me.InitCamera()

        If iRet <> 0 Then
            Me.DeInitCamera()

            iRet = Me.InitCamera()

            If iRet <> 0 Then
                m_oRENSAFENDisplayStatus.HideStatus()
                ' The camera error is prefixed with a headline so the message box shows both the
                ' summary and the inner cause.
                m_sLastError = "Fingerprint Camera Initialization failed - " & vbNewLine & vbNewLine & m_sLastError
                Return 1
            End If
        End If


        iRet = Me.EnableButtons

        If iRet <> 0 Then
            m_oRENSAFENDisplayStatus.HideStatus()
            Return 1
        End If

        m_oRENSAFENDisplayStatus.HideStatus()

        Return 0

ErrorHandler:
        m_oRENSAFENDisplayStatus.HideStatus()
        m_sLastError = "frmFingerImport.DisplayInit: " & CStr(Err.Number) & " - " & Err.Description
        Return 1
    End Function

    ''' <summary>
    ''' Lays the controls out inside the working area reported by GetWorkingDimensions. The three
    ''' buttons are stacked 8 px apart in a left column, the finger list and its prompt sit 8 px
    ''' above the bottom, and the display label fills the space to the right while keeping its
    ''' aspect ratio.
    ''' </summary>
    Private Sub PlaceControls()
        Dim dLblRatio As Double

        Dim lTop As Long
        Dim lLeft As Long
        Dim lHeight As Long
        Dim lWidth As Long

        Dim oDisplayForm As New MUGPDADisplayForm.clsMUGPDADisplayForm
        oDisplayForm.GetWorkingDimensions(Me, lTop, lLeft, lHeight, lWidth, InputPanel1)

        'Buttons
        Me.btnAction.Top = lTop + 8
        Me.btnCancel.Top = Me.btnAction.Top + Me.btnAction.Height + 8
        Me.btnOK.Top = Me.btnCancel.Top + Me.btnCancel.Height + 8

        Me.btnAction.Left = lLeft + 8
        Me.btnCancel.Left = Me.btnAction.Left
        Me.btnOK.Left = Me.btnAction.Left

        'Dropdowns
        Me.cboFinger.Top = lTop + lHeight - (Me.cboFinger.Height + 8)

        Me.lblFingerPrompt.Top = Me.cboFinger.Top

        'Pictures
        dLblRatio = CDbl(Me.lblFingerDisplay.Width) / CDbl(Me.lblFingerDisplay.Height)

        Me.lblFingerDisplay.Top = lTop + 8
        Me.lblFingerDisplay.Left = Me.btnAction.Left + Me.btnAction.Width + 8

        ' Height runs from 8 px below the top of the working area to 8 px above the finger list.
        Me.lblFingerDisplay.Height = Me.cboFinger.Top - Me.lblFingerDisplay.Top - 8
        Me.lblFingerDisplay.Width = CInt(Me.lblFingerDisplay.Height * dLblRatio)

        ' Processes pending messages so the new layout is handled before DisplayInit goes on to
        ' the camera setup.
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Locks every input while initialization runs, so neither the on-screen buttons nor the
    ''' hardware button path (which checks btnAction.Enabled) can act on a half-initialized camera.
    ''' </summary>
    Private Function DisableButtons() As Integer
        On Error GoTo ErrorHandler

        Me.btnAction.Enabled = False
        Me.btnOK.Enabled = False
        Me.btnCancel.Enabled = False
        Me.cboFinger.Enabled = False

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.DisableButtons: " & CStr(Err.Number) & " - " & Err.Description
        Return 1
    End Function

    ''' <summary>
    ''' Returns the form to the idle state: Action reads Live, Cancel and the finger list are
    ''' enabled, and OK is relabelled but left disabled from DisableButtons, so it becomes usable
    ''' only after a capture.
    ''' </summary>
    Private Function EnableButtons() As Integer
        On Error GoTo ErrorHandler

        Me.btnAction.Text = "Live"
        Me.btnAction.Enabled = True
        Me.btnOK.Text = "OK"
        Me.btnCancel.Enabled = True
        Me.cboFinger.Enabled = True

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.EnableButtons: " & CStr(Err.Number) & " - " & Err.Description
        Return 1
    End Function
#End Region

#Region "HARDWARE HELPER FUNCTIONS - Initialize, deinitialize, display"
    ''' <summary>
    ''' Creates a new device object on every call, attaches it to this form, initializes it, selects
    ''' the finger source and passes in the display label. m_bCameraInited is set only when all of
    ''' these steps succeed; any failure returns 1 with a message asking for a reboot.
    ''' </summary>
    Private Function InitCamera() As Integer
        On Error GoTo ErrorHandler

        m_oMV100 = New CrossMatch.Hardware.Handheld.MV100

        m_oMV100.Parent = Me
        If Not m_oMV100.Initialize() Then
            m_sLastError = "frmFingerImport.InitCamera: Error while initializing the camera - please reboot if the problem persists."
            Return 1
        End If
        m_oMV100.Source = CrossMatch.Hardware.Handheld.CaptureSource.Finger
        m_oMV100.FingerLabel(Me.lblFingerDisplay)
        m_bCameraInited = True

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.InitCamera: Error while initializing the camera - please reboot if the problem persists." & vbNewLine & vbNewLine & CStr(Err.Number) & " - " & Err.Description
        Return 1
    End Function

    ''' <summary>
    ''' Stops a running capture before uninitializing and then clears the flag, so a second call
    ''' does nothing. Both Cancel and OK call it before closing.
    ''' </summary>
    Private Function DeInitCamera() As Integer
        On Error GoTo ErrorHandler

        If m_bCameraInited Then
            If m_oMV100.IsCapturing Then
                m_oMV100.StopDevice()
            End If
            m_oMV100.Uninitialize()
            m_bCameraInited = False
        End If

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.DeInitCamera: Error while deinitializing the camera - please reboot if the problem persists." & vbNewLine & vbNewLine & CStr(Err.Number) & " - " & Err.Description
        Return 1
    End Function


#End Region
#Region "FILL FIELDS FUNCTIONS"
    ''' <summary>
    ''' Builds the ten fixed finger codes, C_ID 1 to 10, left thumb through left little and then
    ''' right thumb through right little, and hands them to modDisplay.FillCodeList. These Code
    ''' values are what DisplayInit matches against Finger and what SaveFingerprint returns or
    ''' sends.
    ''' </summary>
    Private Function FillFingerprintFieldLocal() As Integer
        On Error GoTo ErrorHandler

        Dim col As Collection
        Dim lReturn As Integer
        Dim sError As String
        Dim oCode As MUGPDAClass.clsCode


        col = New Collection

        oCode = New MUGPDAClass.clsCode
        oCode.C_ID = "1"
        oCode.Code = "LT"
        oCode.Description = "Left Thumb"
        col.Add(oCode)
        oCode = New MUGPDAClass.clsCode
        oCode.C_ID = "2"
        oCode.Code = "LI"
        oCode.Description = "Left Index"
        col.Add(oCode)
        oCode = New MUGPDAClass.clsCode
        oCode.C_ID = "3"
        oCode.Code = "LM"
        oCode.Description = "Left Middle"
        col.Add(oCode)
        oCode = New MUGPDAClass.clsCode
        oCode.C_ID = "4"
        oCode.Code = "LR"
        oCode.Description = "Left Ring"
        col.Add(oCode)
        oCode = New MUGPDAClass.clsCode
        oCode.C_ID = "5"
        oCode.Code = "LL"
        oCode.Description = "Left Little"
        col.Add(oCode)
        oCode = New MUGPDAClass.clsCode
        oCode.C_ID = "6"
        oCode.Code = "RT"
        oCode.Description = "Right Thumb"
        col.Add(oCode)
        oCode = New MUGPDAClass.clsCode
        oCode.C_ID = "7"
        oCode.Code = "RI"
        oCode.Description = "Right Index"
        col.Add(oCode)
        oCode = New MUGPDAClass.clsCode
        oCode.C_ID = "8"
        oCode.Code = "RM"
        oCode.Description = "Right Middle"
        col.Add(oCode)
        oCode = New MUGPDAClass.clsCode
        oCode.C_ID = "9"
        oCode.Code = "RR"
        oCode.Description = "Right Ring"
        col.Add(oCode)
        oCode = New MUGPDAClass.clsCode
        oCode.C_ID = "10"
        oCode.Code = "RL"
        oCode.Description = "Right Little"
        col.Add(oCode)

        ' FillCodeList reports failure through a nonzero return and fills sError, which becomes
        ' the error shown by the timer tick.
        lReturn = modDisplay.FillCodeList(Me.cboFinger, col, sError)

        If lReturn <> 0 Then
            m_sLastError = sError
            Return 1
        End If

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.FillFingerprintFieldLocal: " & CStr(Err.Number) & " - " & Err.Description
        Return 1
    End Function
#End Region
#Region "DO ACTION"
#Region "Major Functions"
    ''' <summary>
    ''' Toggles the device. While it is capturing, the press stops it (Freeze). Otherwise it starts
    ''' a live scan, labels the button Freeze, and disables OK and Cancel so the dialog cannot save
    ''' or close mid-capture. If Capture fails, Live and Cancel are restored but OK stays disabled.
    ''' </summary>
    Private Function DoAction() As Integer
        On Error GoTo ErrorHandler

        If m_oMV100.IsCapturing Then
            m_oMV100.StopDevice()
        Else
            Me.btnAction.Text = "Freeze"

            Me.btnOK.Enabled = False
            ' Reset to OK so that, in enroll mode, the Save label appears again only when the
            ' capture event fires.
            Me.btnOK.Text = "OK"
            Me.btnCancel.Enabled = False

            If Not m_oMV100.Capture(m_oMV100.Source, CrossMatch.Hardware.Handheld.BitmapMode.Scan) Then
                m_sLastError = "Unspecified Device Error - please try again."
                Me.btnAction.Text = "Live"
                Me.btnCancel.Enabled = True
                Return 1
            End If
        End If

        Return 0

ErrorHandler:
        m_oRENSAFENDisplayStatus.HideStatus()
        m_sLastError = "frmFingerImport.btnAction_Click: " & CStr(Err.Number) & " - " & Err.Description
        Return 1
    End Function
#End Region
#Region "Event Handlers"
    ''' <summary>
    ''' Also invoked by the hardware button handler with placeholder arguments, which is why the
    ''' enabled check below is needed.
    ''' </summary>
    Private Sub btnAction_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles btnAction.Click
        On Error GoTo ErrorHandler

        Dim iRet As Integer

        ' The hardware button path bypasses the control's own enabled state, so this check keeps
        ' device presses from acting while the inputs are locked.
        If Not Me.btnAction.Enabled Then Exit Sub

        iRet = Me.DoAction

        If iRet <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If

        Exit Sub

ErrorHandler:
        MsgBox("frmFingerImport.btnAction_Click: " & CStr(Err.Number) & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)
    End Sub
#End Region
#End Region
#Region "EVENT HANDLERS - Camera Functions"
    Private Sub m_oMV100_OnButtonPressed(ByVal sender As Object, ByVal e As CrossMatch.Hardware.Handheld.ButtonEventArgs) Handles m_oMV100.OnButtonPressed
        On Error GoTo ErrorHandler

        ' Only the Up direction maps to the Action button; every other direction does nothing.
        If e.Direction = CrossMatch.Hardware.Handheld.ButtonDirection.Up Then
            btnAction_Click(New Object(), New System.EventArgs())
        Else
            If e.Direction = CrossMatch.Hardware.Handheld.ButtonDirection.Down Then

            Else
                If e.Direction = CrossMatch.Hardware.Handheld.ButtonDirection.Left Then

                Else

                End If
            End If
        End If

        Exit Sub

ErrorHandler:
        MsgBox("frmFingerImport.m_oMV100_OnButtonPressed: " & CStr(Err.Number) & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)
    End Sub

    ''' <summary>
    ''' Runs when the device delivers a print. It shows Processing for 250 ms, keeps the bitmap
    ''' handle and draws it, then returns to idle. OK is labelled OK in return mode or Save in
    ''' enroll mode, and btnOK_Click uses that label to choose its path.
    ''' </summary>
    Private Sub m_oMV100_OnFingerprintCaptured(ByVal sender As Object, ByVal e As CrossMatch.Hardware.Handheld.ImageEventArgs) Handles m_oMV100.OnFingerprintCaptured
        m_oRENSAFENDisplayStatus.DisplayStatus(Me.Text, "Processing")
        System.Threading.Thread.Sleep(250)
        m_oRENSAFENDisplayStatus.HideStatus()

        ' Kept for later repaints and for WriteCameraImageToFile, which writes this handle to
        ' disk.
        m_oCurrentBitmap = Me.m_oMV100.CurrentBitmap
        m_bImageCaptured = True

        m_oMV100.DrawBitmap(Me.m_oCurrentBitmap)

        Me.btnAction.Text = "Live"
        Me.btnOK.Enabled = True
        If m_bReturnImageByteArrayToCaller Then
            Me.btnOK.Text = "OK"
        Else
            Me.btnOK.Text = "Save"
        End If
        Me.btnCancel.Enabled = True
    End Sub
#End Region
#Region "LABEL FUNCTIONS"
    ''' <summary>
    ''' Redraws the held capture. It is called on label paints, on finger selection changes and
    ''' after each status box is hidden during saving; before any capture it draws nothing.
    ''' </summary>
    Private Sub RepaintFingerprint()
        If m_bImageCaptured Then
            m_oMV100.DrawBitmap(m_oCurrentBitmap)
        End If
    End Sub

    Private Sub lblFingerDisplay_Paint( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblFingerDisplay.Paint
        RepaintFingerprint()
    End Sub

    Private Sub cboFinger_SelectedIndexChanged( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles cboFinger.SelectedIndexChanged
        RepaintFingerprint()
    End Sub
#End Region
#Region "CANCEL/OK BUTTON"
    ''' <summary>
    ''' Releases the camera; a release error is shown but the dialog still closes. Return mode
    ''' always reports False. Enroll mode reports whether any print was enrolled during the session.
    ''' </summary>
    Private Sub btnCancel_Click( _
ByVal sender As System.Object, _
ByVal e As System.EventArgs) Handles btnCancel.Click
        On Error GoTo ErrorHandler

        Dim iRet As Integer

        If Not Me.btnCancel.Enabled Then Exit Sub

        iRet = Me.DeInitCamera

        If iRet <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
        End If

        If m_bReturnImageByteArrayToCaller Then
            m_bOK = False
        Else
            m_bOK = m_bPrintsSaved
        End If


        Me.Close()

        Exit Sub

ErrorHandler:
        MsgBox("frmFingerImport.btnCancel_Click: " & CStr(Err.Number) & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)
    End Sub

    ''' <summary>
    ''' Deletes the previous BMP first, so the existence check that follows proves this call wrote
    ''' the file rather than finding a leftover.
    ''' </summary>
    Private Function WriteCameraImageToFile() As Integer
        On Error GoTo ErrorHandler

        If System.IO.File.Exists(m_sFileName & ".BMP") Then System.IO.File.Delete(m_sFileName & ".BMP")
        CrossMatch.Hardware.Handheld.MV100.SaveBitmap(m_sFileName & ".BMP", m_oCurrentBitmap)

        If Not System.IO.File.Exists(m_sFileName & ".BMP") Then
            m_oRENSAFENDisplayStatus.HideStatus()
            m_sLastError = "Bmp writing failed.  Bmp file does not exist."
            Return 1
        End If

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.WriteCameraImageToFile: " & CStr(Err.Number) & " - " & Err.Description
        Return 1
    End Function


    ''' <summary>
    ''' Requires a selected finger, then runs a pipeline: delete the stale target, write the BMP,
    ''' convert it to ImageType, confirm the file exists, optionally compress to .cmp and confirm
    ''' that file, read the chosen file into bytes, and finally return or enroll them. Every failure
    ''' hides the status box, repaints the print, sets m_sLastError and returns 1.
    ''' </summary>
    Private Function SaveFingerprint() As Integer
        On Error GoTo ErrorHandler

        Dim sExt As String
        Dim iRet As Integer
        Dim oFingerBytes() As Byte
        Dim oFingerStream As System.IO.FileStream

        Dim oComm As MUGPDACommXML.clsMUGPDACommXML
        Dim oCompressor As MUGPDAHuffman.clsMUGPDAHuffman
        Dim oCode As MUGPDAClass.clsCode

        Dim oIC As MUGPDAImageConvert.clsMUGPDAImageConvert = New MUGPDAImageConvert.clsMUGPDAImageConvert
        oCompressor = New MUGPDAHuffman.clsMUGPDAHuffman


        oCode = Me.cboFinger.SelectedItem
        ' SelectedItem is Nothing when no finger is selected, for example when DisplayInit found
        ' no match for Finger; a blank Code is rejected the same way.
        If oCode Is Nothing Then
            m_sLastError = "Select the finger being printed."
            cboFinger.Focus()
            Return 1
        Else
            If oCode.Code = "" Then
                m_sLastError = "Select the finger being printed."
                cboFinger.Focus()
                Return 1
            End If
        End If

        sExt = oIC.GetImageTypeFileExtension(m_eImageType)

        ' The old converted file is removed so the existence check after conversion reflects this
        ' run only.
        If System.IO.File.Exists(m_sFileName & "." & sExt) Then System.IO.File.Delete(m_sFileName & "." & sExt)

        '1. Capture the image and save it to the specified file name if a file name is specified.
        '2. Convert the image to be sent to the specified file name if a file name is specified.
        '3. Compress the image if compression is specified.
        m_oRENSAFENDisplayStatus.DisplayStatus(Me.Text, "Saving Image")

        iRet = Me.WriteCameraImageToFile

        If iRet <> 0 Then
            m_oRENSAFENDisplayStatus.HideStatus()
            Me.RepaintFingerprint()
            Return 1
        End If

        m_oRENSAFENDisplayStatus.DisplayStatus(Me.Text, "Processing Image")

        ' Receives the base name without an extension and BMP as the source type, so it works from
        ' the BMP just written and produces the file named with sExt.
        iRet = oIC.ConvertImage(m_sFileName, _
                MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.BMP, _
                m_eImageType, 0, 0, 0, 0, 0.0)

        If iRet <> 0 Then
            m_oRENSAFENDisplayStatus.HideStatus()
            m_sLastError = oIC.LastError
            Return 1
        End If

        If Not System.IO.File.Exists(m_sFileName & "." & sExt) Then
            m_oRENSAFENDisplayStatus.HideStatus()
            Me.RepaintFingerprint()
            m_sLastError = sExt & " conversion failed.  " & sExt & " file does not exist."
            Return 1
        End If

        'Compress the image
        If m_bCompress Then
            m_oRENSAFENDisplayStatus.DisplayStatus(Me.Text, "Compressing Image")

            ' Reads the converted file and writes a sibling with ".cmp" appended; failure text
            ' comes from the compressor's LastError.
            iRet = oCompressor.EncodeFile(m_sFileName & "." & sExt, m_sFileName & "." & sExt & ".cmp")

            If iRet <> 0 Then
                m_oRENSAFENDisplayStatus.HideStatus()
                Me.RepaintFingerprint()
                m_sLastError = oCompressor.LastError
                Return 1
            End If

            If Not System.IO.File.Exists(m_sFileName & "." & sExt & ".cmp") Then
                m_oRENSAFENDisplayStatus.HideStatus()
                Me.RepaintFingerprint()
                m_sLastError = "Image Compression failed.  Compressed file does not exist."
                Return 1
            End If
        End If


        'Send the image
        If m_bCompress Then
            ' The file read matches m_bCompress, so the bytes returned or sent are in the same
            ' form that sExt and the compress setting describe.
            oFingerStream = New System.IO.FileStream(m_sFileName & "." & sExt & ".cmp", System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Else
            oFingerStream = New System.IO.FileStream(m_sFileName & "." & sExt, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        End If
        ' An upper bound of Length - 1 gives exactly Length bytes; a 5000-byte file, for example,
        ' gives indices 0 to 4999, filled by a single Read.
        ReDim oFingerBytes(oFingerStream.Length - 1)
        oFingerStream.Read(oFingerBytes, 0, oFingerStream.Length)
        oFingerStream.Close()

        'They can tell us to return an image byte array or to enroll a fingerprint in the database.
        If m_bReturnImageByteArrayToCaller Then
            ' Return mode stores the bytes and the chosen code for the caller and sends nothing;
            ' btnOK_Click then sets m_bOK.
            m_oImageByteArray = oFingerBytes
            m_sFinger = oCode.Code
        Else
            If Not m_bReturnImageByteArrayToCaller Then
                m_oRENSAFENDisplayStatus.DisplayStatus(Me.Text, "Sending Print to Database")

                oComm = New MUGPDACommXML.clsMUGPDACommXML

                ' The connection settings are copied from the form's properties, and the
                ' enrollment carries the ID chain, the finger code, the extension and the bytes.
                With oComm
                    .CommURL = m_sCommURL
                    .SQLServer = m_sSQLServer
                    .DSN = m_sDSN
                    .DBUserName = m_sDBUserName
                    .DBPassword = m_sDBPassword
                    iRet = .EnrollFingerprint(m_sSite, _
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
                                    oCode.Code, _
                                    sExt, oFingerBytes)
                End With

                If iRet <> 0 Then
                    m_oRENSAFENDisplayStatus.HideStatus()
                    Me.RepaintFingerprint()
                    m_sLastError = oComm.LastError
                    Return 1
                End If

                ' Set only after enrollment succeeds, so a later OK or Cancel reports success for
                ' the session.
                m_bPrintsSaved = True
            End If
        End If

        m_oRENSAFENDisplayStatus.HideStatus()
        Me.RepaintFingerprint()

        Return 0

ErrorHandler:
        m_oRENSAFENDisplayStatus.HideStatus()
        Me.RepaintFingerprint()
        m_sLastError = "frmFingerImport.SaveFingerprint: " & CStr(Err.Number) & " - " & Err.Description
        Return 1
    End Function


    ''' <summary>
    ''' Chooses a path from the mode and the OK label. Return mode with a capture saves to memory,
    ''' releases the camera, sets m_bOK to True and closes. Enroll mode with the label OK releases
    ''' the camera and closes with m_bPrintsSaved. Enroll mode with the label Save enrolls the print
    ''' and stays open, so several fingers can be enrolled in one session.
    ''' </summary>
    Private Sub btnOK_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles btnOK.Click
        On Error GoTo ErrorHandler
        Dim iRet As Integer


        If Not Me.btnOK.Enabled Then Exit Sub
        If m_bReturnImageByteArrayToCaller And Not m_bImageCaptured Then
            If iRet <> 0 Then
                MsgBox("Please capture a fingerprint or click Cancel.", MsgBoxStyle.OkOnly, Me.Text)
                Me.RepaintFingerprint()
                Exit Sub
            End If

        Else
            If m_bReturnImageByteArrayToCaller And m_bImageCaptured Then

                iRet = SaveFingerprint()
                If iRet <> 0 Then
                    MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                    Me.RepaintFingerprint()
                    Exit Sub
                End If


                iRet = DeInitCamera()

                If iRet <> 0 Then
                    MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                End If

                m_bOK = True
                Me.Close()

                Exit Sub

            Else
                ' In enroll mode, OK means the last capture has already been saved or nothing has
                ' been captured, so pressing it ends the session.
                If Me.btnOK.Text = "OK" Then
                    iRet = Me.DeInitCamera

                    If iRet <> 0 Then
                        MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                    End If

                    m_bOK = m_bPrintsSaved

                    Me.Close()

                    Exit Sub
                End If

                iRet = SaveFingerprint()
                If iRet <> 0 Then
                    MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                    Me.RepaintFingerprint()
                    Exit Sub
                End If

            End If

            ' After a successful enrollment the label becomes OK, so the next press closes the
            ' dialog unless a new capture sets it back to Save.
            Me.btnOK.Text = "OK"
        End If
        Exit Sub

ErrorHandler:
        MsgBox("frmFingerImport.btnCancel_Click: " & CStr(Err.Number) & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)
    End Sub

    ''' <summary>
    ''' Runs however the form closes and restores the input panel state recorded in Load, undoing
    ''' the change made in DisplayInit.
    ''' </summary>
    Private Sub frmFingerImport_Closing( _
    ByVal sender As Object, _
    ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        InputPanel1.Enabled = m_bInputPanelEnabled

    End Sub
#End Region

End Class
