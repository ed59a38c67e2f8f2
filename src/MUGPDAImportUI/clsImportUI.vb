''' <summary>
''' The capture add-in that the programs call. Display picks the capture for the hardware: the
''' Symbol MC75 uses GarleTix's clsGarleTix (through clsIFImportUI), any other device DradaRo's
''' frmFingerImport (the MV100). The caller's settings are copied in before each capture, and the
''' image, its type and the finger are copied back after it.
''' </summary>
Public Class clsImportUI

    ' (0 = General Import, 1 = Photo, 2 = Fingerprint); only fingerprints are captured here.
    Public Enum MUGPDAImportType
        MUGPDAImportFingerprint = 2
    End Enum

    Private m_sFinger As String = ""
    Private m_bLimitFingers As Boolean = False
    Private m_sLimitedFingers As String()
    Private m_iNumLimitedFingers As Integer = 0
    Private m_bLocal As Boolean = False
    Private m_bKeepAlive As Boolean = False
    Private m_bCompress As Boolean = False
    Private m_bReturnImageByteArrayToCaller As Boolean = False
    Private m_eImageType As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType
    Private m_oImageByteArray As Byte()
    Private m_eDisplayType As MUGPDAImportType = MUGPDAImportType.MUGPDAImportFingerprint

    ''' <summary>
    ''' The MC75 add-in is made on the first Display and kept (it holds its form) until DeInit.
    ''' </summary>
    Private m_oIFImportUI As MUGPDAIFImportUI.clsIFImportUI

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

    Public Property Local() As Boolean
        Get
            Local = m_bLocal
        End Get
        Set(ByVal Value As Boolean)
            m_bLocal = Value
        End Set
    End Property

    Public Property KeepAlive() As Boolean
        Get
            KeepAlive = m_bKeepAlive
        End Get
        Set(ByVal Value As Boolean)
            m_bKeepAlive = Value
        End Set
    End Property

    Public Property Compress() As Boolean
        Get
            Compress = m_bCompress
        End Get
        Set(ByVal Value As Boolean)
            m_bCompress = Value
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

    Public Property ImageType() As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType
        Get
            ImageType = m_eImageType
        End Get
        Set(ByVal Value As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType)
            m_eImageType = Value
        End Set
    End Property

    Public Property ImageByteArray() As Byte()
        Get
            ImageByteArray = m_oImageByteArray
        End Get
        Set(ByVal Value As Byte())
            m_oImageByteArray = Value
        End Set
    End Property

    Public Property DisplayType() As MUGPDAImportType
        Get
            DisplayType = m_eDisplayType
        End Get
        Set(ByVal Value As MUGPDAImportType)
            m_eDisplayType = Value
        End Set
    End Property

    ''' <summary>
    ''' Shows the capture of this device. Returns True when a print was captured (its bytes, type
    ''' and finger are then in ImageByteArray, ImageType and Finger), False when it was not.
    ''' </summary>
    Public Function Display() As Boolean
        Dim oDevice As New MUGPDAClass.clsDevice
        Dim bRet As Boolean
        If oDevice.GetHardware() = "MC75" Then
            If m_oIFImportUI Is Nothing Then
                m_oIFImportUI = New GarleTix.clsGarleTix
            End If
            With m_oIFImportUI
                .Finger = m_sFinger
                .LimitFingers = m_bLimitFingers
                .LimitedFingers = m_sLimitedFingers
                .NumLimitedFingers = m_iNumLimitedFingers
                .Local = m_bLocal
                .KeepAlive = m_bKeepAlive
                .Compress = m_bCompress
                .ReturnImageByteArrayToCaller = m_bReturnImageByteArrayToCaller
                .ImageType = m_eImageType
                bRet = .Display()
                m_oImageByteArray = .ImageByteArray
                m_eImageType = .ImageType
                m_sFinger = .Finger
            End With
        Else
            ' The MV100 dialog sets its camera up when it loads and releases it when it closes,
            ' so a new one is shown for each capture.
            Dim oForm As New DradaRo.frmFingerImport
            With oForm
                .Finger = m_sFinger
                .LimitFingers = m_bLimitFingers
                .LimitedFingers = m_sLimitedFingers
                .NumLimitedFingers = m_iNumLimitedFingers
                .Local = m_bLocal
                .Compress = m_bCompress
                .ReturnImageByteArrayToCaller = m_bReturnImageByteArrayToCaller
                .ImageType = m_eImageType
                bRet = .Display()
                m_oImageByteArray = .ImageByteArray
                m_eImageType = .ImageType
                m_sFinger = .Finger
            End With
            oForm.Dispose()
        End If
        Display = bRet
    End Function

    ''' <summary>
    ''' Releases the MC75 add-in (and its form). Returns 0.
    ''' </summary>
    Public Function DeInit() As Integer
        If Not m_oIFImportUI Is Nothing Then
            m_oIFImportUI.DeInit()
            m_oIFImportUI = Nothing
        End If
        DeInit = 0
    End Function

End Class
