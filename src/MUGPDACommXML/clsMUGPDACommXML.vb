''' <summary>
''' The value type a procedure's return value is read as.
''' </summary>
Public Enum return_type
    MUXML_LONG
End Enum

''' <summary>
''' One parameter of a stored procedure run by clsMUGPDACommXML.ExecuteProcedure.
''' </summary>
Public Class clsCommDBParam
    Public Name As String
    Public Ordinal As Integer
    Public Output As Boolean
    Public Value As Object
    Public DataType As Object
    Public IsNull As Boolean

    Public Sub New(ByVal sName As String, ByVal iOrdinal As Integer, ByVal bOutput As Boolean, ByVal oValue As Object, ByVal oDataType As Object, ByVal bIsNull As Boolean)
        Name = sName
        Ordinal = iOrdinal
        Output = bOutput
        Value = oValue
        DataType = oDataType
        IsNull = bIsNull
    End Sub
End Class

''' <summary>
''' Talks to the server's MUGRemoteService at CommURL: stored procedures, images and prints, and the
''' connection test. Each call returns 0 on success, else 1 with the reason in LastError
''' (ExecuteProcedure raises a failure of the service call).
''' </summary>
Public Class clsMUGPDACommXML

    Private Const HANDLER As String = "MUGRemoteServerHandlerCommXML.clsMUGRemoteServerHandlerCommXML"
    Private Const CLIENT_VERSION As Integer = 1

    Private m_sLastError As String = ""
    Private m_sReturnValue As String = ""

    Public CommURL As String
    Public SQLServer As String
    Public DSN As String
    Public DBUserName As String
    Public DBPassword As String

    Public Function LastError() As String
        Return m_sLastError
    End Function

    ''' <summary>
    ''' The return value of the last procedure run, as text.
    ''' </summary>
    Public ReadOnly Property ReturnValue() As String
        Get
            Return m_sReturnValue
        End Get
    End Property

    ''' <summary>
    ''' A failure of the service call itself is raised to the caller; a procedure the server could
    ''' not run returns 1 with the reason in LastError.
    ''' </summary>
    Public Function ExecuteProcedure(ByVal sProcedure As String, ByVal bReturnsRows As Boolean, ByVal bReturnValue As Boolean, ByVal eReturnType As return_type, ByVal oParams As Collection) As Integer
        Dim oSent(oParams.Count - 1) As Object
        Dim i As Integer = 0
        For Each oParam As clsCommDBParam In oParams
            oSent(i) = New Object() {oParam.Name, oParam.Ordinal, oParam.Output, oParam.Value}
            i = i + 1
        Next
        Dim oArgs() As Object = {sProcedure, bReturnsRows, bReturnValue, CInt(eReturnType), oSent, ""}
        m_sReturnValue = ""
        If Request("ExecuteProcedure", oArgs) <> 0 Then Return 1
        m_sReturnValue = CStr(oArgs(5))
        Return 0
    End Function

    Public Function SaveImage(ByVal sSite As String, ByVal sSI_ID As String, ByVal sUserName As String, _
                              ByVal sTop_D_ID As String, ByVal sParent_D_ID As String, ByVal sD_ID As String, _
                              ByVal sTop_R_ID As String, ByVal sParent_R_ID As String, ByVal sR_ID As String, _
                              ByVal sF_ID As String, ByVal sFI_ID As String, ByVal sExtension As String, _
                              ByVal bCompressed As Boolean, ByVal oImage() As Byte) As Integer
        On Error GoTo ErrorHandler
        Return Request("SaveImage", New Object() {sSite, sSI_ID, sUserName, sTop_D_ID, sParent_D_ID, sD_ID, _
                       sTop_R_ID, sParent_R_ID, sR_ID, sF_ID, sFI_ID, sExtension, bCompressed, oImage})
ErrorHandler:
        m_sLastError = "clsMUGPDACommXML.SaveImage: " & Err.Description
        Return 1
    End Function

    Public Function EnrollFingerprint(ByVal sSite As String, ByVal sSI_ID As String, ByVal sUserName As String, _
                                      ByVal sTop_D_ID As String, ByVal sParent_D_ID As String, ByVal sD_ID As String, _
                                      ByVal sTop_R_ID As String, ByVal sParent_R_ID As String, ByVal sR_ID As String, _
                                      ByVal sF_ID As String, ByVal sFI_ID As String, ByVal sFinger As String, _
                                      ByVal sExtension As String, ByVal oPrint() As Byte) As Integer
        On Error GoTo ErrorHandler
        Return Request("EnrollFingerprint", New Object() {sSite, sSI_ID, sUserName, sTop_D_ID, sParent_D_ID, sD_ID, _
                       sTop_R_ID, sParent_R_ID, sR_ID, sF_ID, sFI_ID, sFinger, sExtension, oPrint})
ErrorHandler:
        m_sLastError = "clsMUGPDACommXML.EnrollFingerprint: " & Err.Description
        Return 1
    End Function

    ''' <summary>
    ''' bConnected tells whether the server answered that it can serve; sStatus says so in words.
    ''' </summary>
    Public Function TestConnection(ByRef bConnected As Boolean, ByRef sStatus As String) As Integer
        On Error GoTo ErrorHandler
        bConnected = False
        bConnected = NewService().TestConnection()
        If bConnected Then sStatus = "Connected to " & CommURL Else sStatus = "The server at " & CommURL & " can not serve"
        Return 0
ErrorHandler:
        m_sLastError = "clsMUGPDACommXML.TestConnection: " & Err.Description
        Return 1
    End Function

    ' Sends oArgs to the server's CommXML handler; its reply replaces oArgs.
    Private Function Request(ByVal sMethod As String, ByRef oArgs() As Object) As Integer
        Dim sError As String = ""
        If NewService().HandleRequest(CLIENT_VERSION, HANDLER, sMethod, oArgs, sError) <> 0 Then
            m_sLastError = "clsMUGPDACommXML." & sMethod & ": " & sError
            Return 1
        End If
        Return 0
    End Function

    Private Function NewService() As MUGRemoteServer.MUGRemoteService
        NewService = New MUGRemoteServer.MUGRemoteService
        NewService.Url = CommURL
    End Function
End Class
