' Polls a fixed URL on a background worker to decide whether the application is online, and
' exposes the result as a flag, an image and a caption. Setting AlwaysAvailableUrl to a non-empty
' value starts the first check. Each completed check re-enables the timer, and its ticks (or
' ForceTimer) start the next check. The timer is off while a check runs, so timer-driven checks do
' not overlap. Disabled short-circuits every stage.
Option Explicit On
Option Strict On

Imports MUGPDABackgroundWorker

Public Class clsBWConnectivityCheck

    Private m_oOfflineImage As System.Drawing.Image = My.Resources.network_offline_m
    Private m_oOnlineImage As System.Drawing.Image = My.Resources.network_receive_m
    Private m_bConnectivity As Boolean = False
    Private m_sStatus As String = ""
    ''' <summary>
    ''' Windows Forms timer, so Tick runs on the UI thread; it starts disabled and only the
    ''' completion handler turns it on.
    ''' </summary>
    Private WithEvents UpdateTimer As New System.Windows.Forms.Timer
    Private WithEvents UpdateBackgroundWorker As New clsBackgroundWorker
    Private m_sAlwaysAvailableUrl As String = "http://www.vendorsite.example"
    ''' <summary>
    ''' Declared after m_oOfflineImage so this initializer sees it; the instance reports offline
    ''' until a check succeeds.
    ''' </summary>
    Private m_oImage As System.Drawing.Image = m_oOfflineImage
    Private m_sText As String = "Working Offline"
    Private m_bDisabled As Boolean = False

    Public Event WorkStart()
    Public Event WorkComplete()

    ''' <summary>
    ''' Milliseconds, passed straight to the timer.
    ''' </summary>
    Public Property UpdateInterval() As Integer
        Get
            Return Me.UpdateTimer.Interval
        End Get
        Set(ByVal iVal As Integer)
            Me.UpdateTimer.Interval = iVal
        End Set
    End Property

    ''' <summary>
    ''' While True, ticks do nothing. A check that completes while disabled leaves the timer off, so
    ''' clearing this flag alone does not resume polling in that case; setting AlwaysAvailableUrl
    ''' does.
    ''' </summary>
    Public Property Disabled() As Boolean
        Get
            Return Me.m_bDisabled
        End Get
        Set(ByVal bVal As Boolean)
            Me.m_bDisabled = bVal
        End Set
    End Property

    Public Property AlwaysAvailableUrl() As String
        Get
            Return m_sAlwaysAvailableUrl
        End Get
        Set(ByVal sVal As String)
            m_sAlwaysAvailableUrl = sVal
            ' A check already running reads the new URL on its next run.
            If Not String.IsNullOrEmpty(sVal) AndAlso Not Me.UpdateBackgroundWorker.IsBusy Then
                ' The timer is stopped so it cannot start a second run; the completion handler
                ' turns it back on. WorkStart is not raised on this path.
                Me.UpdateTimer.Enabled = False
                Me.UpdateBackgroundWorker.RunWorkerAsync()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the connectivity image
    ''' </summary>
    Public Property Image() As System.Drawing.Image
        Get
            Return Me.m_oImage
        End Get
        Set(ByVal oVal As System.Drawing.Image)
            Me.m_oImage = oVal
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the connectivity text
    ''' </summary>
    Public Property Text() As String
        Get
            Return Me.m_sText
        End Get
        Set(ByVal sVal As String)
            Me.m_sText = sVal
        End Set
    End Property

    ''' <summary>
    ''' The connectivity state, True=Connected, False=Not Connected
    ''' </summary>
    Public Property Connectivity() As Boolean
        Get
            Return Me.m_bConnectivity
        End Get
        Set(ByVal bVal As Boolean)
            Me.m_bConnectivity = bVal
        End Set
    End Property

    ''' <summary>
    ''' Holds the reason from the most recent failed check; a successful check does not clear it, so
    ''' it is meaningful only while Connectivity is False.
    ''' </summary>
    Public Function GetStatus() As String
        Return Me.m_sStatus
    End Function

    ''' <summary>
    ''' Forces a connectivity update
    ''' </summary>
    ''' <remarks>Does NOT set the image or text to the working image/text</remarks>
    Public Sub ForceTimer()
        ' Enabled is False while a check runs, because OnTick and the URL setter switch it off, so
        ' this also keeps a forced update from restarting a busy worker.
        If Not UpdateTimer.Enabled Then Exit Sub
        Call OnTick()
    End Sub

    Private Sub InitializeComponent()
        Me.UpdateTimer.Interval = 60000
    End Sub

    Private Sub UpdateBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles UpdateBackgroundWorker.DoWork
        If Me.m_bDisabled Then Exit Sub
        Call Me.BackgroundWorker_DoWork(sender, e)
    End Sub

    Private Sub UpdateBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles UpdateBackgroundWorker.RunWorkerCompleted
        If Me.m_bDisabled Then Exit Sub
        Call Me.BackgroundWorker_RunWorkerCompleted(sender, e)
    End Sub

    Private Sub UpdateTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateTimer.Tick
        Call Me.OnTick()
    End Sub

    Private Sub OnTick()
        If Me.m_bDisabled Then Exit Sub

        ' Stopping the timer before starting work keeps ticks from queuing another run; since
        ' completion re-enables it, the interval is the gap between the end of one check and the
        ' start of the next.
        Me.UpdateTimer.Enabled = False
        RaiseEvent WorkStart()
        UpdateBackgroundWorker.RunWorkerAsync()
    End Sub


    Private Sub BackgroundWorker_DoWork(ByVal sender As Object, ByVal e As MUGPDABackgroundWorker.DoWorkEventArgs)
        If Me.m_bDisabled Then Exit Sub

        Dim bConnected As Boolean = False
        Dim iRetVal As Integer
        Dim oXML As MUGPDACommXML.clsMUGPDACommXML
        Dim sStatus As String = ""

        ' Defaults to offline so every early exit below reports no connectivity.
        e.Result = False
        'Check connectivity
        oXML = New MUGPDACommXML.clsMUGPDACommXML
        oXML.CommURL = Me.m_sAlwaysAvailableUrl
        ' There are two failure kinds: a nonzero return means the test itself failed, and the
        ' message comes from LastError; zero with bConnected False means the target was
        ' unreachable, and sStatus says why.
        iRetVal = oXML.TestConnection(bConnected, sStatus)
        If iRetVal <> 0 Then
            'Connection test failed, bail!
            m_sStatus = oXML.LastError()
            Exit Sub
        End If
        If Not bConnected Then
            'Lookup returned a no-connection
            m_sStatus = sStatus
            Exit Sub
        End If
        e.Result = True
    End Sub

    Private Sub BackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As MUGPDABackgroundWorker.RunWorkerCompletedEventArgs)
        If Me.m_bDisabled Then Exit Sub
        ' An exception from DoWork arrives here and is rethrown, skipping the state update and
        ' leaving the timer off, which ends polling.
        If Not e.Error Is Nothing Then
            'Raise exception
            Throw e.Error
        End If
        If CBool(e.Result) = True Then
            'Connection available
            Me.Image = Me.m_oOnlineImage
            Me.Text = "Working Online"
            Me.m_bConnectivity = True
        Else
            'Connection NOT available
            Me.Image = Me.m_oOfflineImage
            Me.Text = "Working Offline"
            Me.m_bConnectivity = False
        End If
        RaiseEvent WorkComplete()
        ' Re-enabled last, so the countdown to the next check starts only after listeners have
        ' handled WorkComplete.
        Me.UpdateTimer.Enabled = True
    End Sub

End Class
