''' <summary>
''' Carries the outcome of one fingerprint capture as four independent read/write values with no
''' validation or other logic. They match the image type, finger code, image bytes and success
''' result that frmFingerImport exposes once its dialog closes. The empty constructor leaves every
''' value at its type default.
''' </summary>
Public Class clsFingerReturn
    Private m_eImageType As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType
    Private m_sFinger As String
    Private m_bOK As Boolean
    Private m_oFingerprint As Byte()

    Public Property ImageType() As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType
        Get
            ImageType = m_eImageType
        End Get
        Set(ByVal Value As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType)
            m_eImageType = Value
        End Set
    End Property

    Public Property Finger() As String
        Get
            Finger = m_sFinger
        End Get
        Set(ByVal Value As String)
            m_sFinger = Value
        End Set
    End Property

    Public Property Fingerprint() As Byte()
        Get
            Fingerprint = m_oFingerprint
        End Get
        Set(ByVal Value As Byte())
            m_oFingerprint = Value
        End Set
    End Property

    Public Property OK() As Boolean
        Get
            OK = m_bOK
        End Get
        Set(ByVal Value As Boolean)
            m_bOK = Value
        End Set
    End Property

    Public Sub New()
    End Sub
End Class
