' The capture add-in interface: an image capture dialog (such as GarleTix's clsGarleTix) takes the
' caller's settings, shows itself with Display and hands back the image, its type and the finger.
Public Interface clsIFImportUI

    ' The image types a capture can return. BMP and JPEG are what MUGPDAImageConvert converts
    ' between; WSQ is the fingerprint format LandeVo asks for.
    Enum MUGPDAImageType
        BMP
        JPEG
        GIF
        WSQ
    End Enum

    Property CommURL() As String
    Property SQLServer() As String
    Property DSN() As String
    Property DBUserName() As String
    Property DBPassword() As String
    Property Site() As String
    Property SI_ID() As String
    Property UserName() As String
    Property Password() As String
    Property Top_D_ID() As String
    Property Parent_D_ID() As String
    Property D_ID() As String
    Property Top_R_ID() As String
    Property Parent_R_ID() As String
    Property R_ID() As String
    Property F_ID() As String
    Property FI_ID() As String
    Property Finger() As String
    Property ImageType() As MUGPDAImageType
    Property ImageByteArray() As Byte()
    Property ReturnImageByteArrayToCaller() As Boolean
    Property Compress() As Boolean
    Property Local() As Boolean
    Property KeepAlive() As Boolean
    Property LimitFingers() As Boolean
    Property LimitedFingers() As String()
    Property NumLimitedFingers() As Integer

    Function Display() As Boolean
    Function DeInit() As Integer

End Interface
