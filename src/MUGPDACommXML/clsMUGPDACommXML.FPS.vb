''' <summary>
''' The FPS calls: logon, password change, device registration and print search through the FPS web
''' service at CommURL. Each returns 0 on success, else 1 with the reason in LastError.
''' </summary>
Partial Public Class clsMUGPDACommXML

    ''' <summary>
    ''' bNeedsPasswordChange tells that the server sent a warning (sMsg), e.g. that the password
    ''' expires soon.
    ''' </summary>
    Public Function FPSUserLogon(ByVal sUserName As String, ByVal sPassword As String, _
                                 ByRef bNeedsPasswordChange As Boolean, ByRef sMsg As String) As Integer
        ' Any exception from the proxy, such as a network failure or a SOAP fault, jumps to
        ' ErrorHandler and becomes 1 with its number and text in LastError.
        On Error GoTo ErrorHandler
        Dim oRet As FPS.UserLogonRet = NewFPSService().UserLogon(sUserName, sPassword)
        ' A reply with Success False returns before the ByRef outputs are touched, so the caller's
        ' values stay as they were.
        If Not oRet.Success Then Return FPSError("FPSUserLogon", oRet.ErrorStr)
        ' Warning and WarningMsg are copied only on a successful logon.
        bNeedsPasswordChange = oRet.Warning
        sMsg = oRet.WarningMsg
        Return 0
ErrorHandler:
        Return FPSError("FPSUserLogon", Err.Number & " - " & Err.Description)
    End Function

    Public Function FPSChangePassword(ByVal sUserName As String, ByVal sOldPassword As String, ByVal sNewPassword As String) As Integer
        On Error GoTo ErrorHandler
        ' ChangePassword replies with the plain Ret type, so Success and ErrorStr are all there is
        ' to check.
        Dim oRet As FPS.Ret = NewFPSService().ChangePassword(sUserName, sOldPassword, sNewPassword)
        If Not oRet.Success Then Return FPSError("FPSChangePassword", oRet.ErrorStr)
        Return 0
ErrorHandler:
        Return FPSError("FPSChangePassword", Err.Number & " - " & Err.Description)
    End Function

    Public Function FPSRegisterDevice(ByVal sMachineName As String, ByVal sDeviceType As String, ByVal sUserName As String, _
                                      ByVal sDeviceId As String, ByVal sDeviceModel As String) As Integer
        On Error GoTo ErrorHandler
        Dim oRet As FPS.Ret = NewFPSService().RegisterDevice(sMachineName, sDeviceType, sUserName, sDeviceId, sDeviceModel)
        If Not oRet.Success Then Return FPSError("FPSRegisterDevice", oRet.ErrorStr)
        Return 0
ErrorHandler:
        Return FPSError("FPSRegisterDevice", Err.Number & " - " & Err.Description)
    End Function

    ''' <summary>
    ''' 0 when the device is registered (bPending: its registration still awaits approval), else 1.
    ''' </summary>
    Public Function FPSRegisterDeviceResults(ByVal sDeviceId As String, ByRef bPending As Boolean) As Integer
        On Error GoTo ErrorHandler
        Dim oRet As FPS.DeviceRegistrationRet = NewFPSService().RegisterDeviceResults(sDeviceId)
        If Not oRet.Success Then Return FPSError("FPSRegisterDeviceResults", oRet.ErrorStr)
        ' A 0 return with bPending True means the server knows the device but has not yet approved
        ' it; callers must check both.
        bPending = oRet.RegistrationPending
        Return 0
ErrorHandler:
        Return FPSError("FPSRegisterDeviceResults", Err.Number & " - " & Err.Description)
    End Function

    ''' <summary>
    ''' Submits up to two prints; sSearchId names the search for FPSSearchStatus and FPSSearchFetchResult.
    ''' </summary>
    Public Function FPSSearch(ByVal oPrint1() As Byte, ByVal iFinger1 As Integer, ByVal oPrint2() As Byte, ByVal iFinger2 As Integer, _
                              ByVal sMachineName As String, ByVal sDeviceId As String, ByVal sUserName As String, _
                              ByRef sSearchId As String) As Integer
        On Error GoTo ErrorHandler
        Dim oRet As FPS.SearchRet = NewFPSService().Search(oPrint1, iFinger1, oPrint2, iFinger2, sMachineName, sDeviceId, sUserName)
        If Not oRet.Success Then Return FPSError("FPSSearch", oRet.ErrorStr)
        ' The reference id is the handle for the later status and fetch calls; it is set only when
        ' the server reports success.
        sSearchId = oRet.ReferenceId
        Return 0
ErrorHandler:
        Return FPSError("FPSSearch", Err.Number & " - " & Err.Description)
    End Function

    ''' <summary>
    ''' Called with the id from FPSSearch; bSearching and iHits are copied from the same reply, so
    ''' each call gives one consistent snapshot.
    ''' </summary>
    Public Function FPSSearchStatus(ByVal sSearchId As String, ByRef bSearching As Boolean, ByRef iHits As Integer) As Integer
        On Error GoTo ErrorHandler
        Dim oRet As FPS.SearchResultsRet = NewFPSService().SearchResults(sSearchId)
        If Not oRet.Success Then Return FPSError("FPSSearchStatus", oRet.ErrorStr)
        bSearching = oRet.SearchPending
        iHits = oRet.NumberOfHits
        Return 0
ErrorHandler:
        Return FPSError("FPSSearchStatus", Err.Number & " - " & Err.Description)
    End Function

    ''' <summary>
    ''' The iIndex-th hit (from 1): iCount prompts in sFields with their sValues, and the front image.
    ''' </summary>
    Public Function FPSSearchFetchResult(ByVal sSearchId As String, ByVal iIndex As Integer, ByRef sFields() As String, _
                                         ByRef sValues() As String, ByRef iCount As Integer, ByRef oFrontImage() As Byte) As Integer
        On Error GoTo ErrorHandler
        Dim oRet As FPS.SearchResultReturnRet = NewFPSService().SearchResultReturn(sSearchId, iIndex)
        If Not oRet.Success Then Return FPSError("FPSSearchFetchResult", oRet.ErrorStr)
        ' The prompts, values, count and image come back in the shape clsMUGPDACaptureUI takes
        ' through its FingerLookupEx properties.
        sFields = oRet.DataPrompts
        sValues = oRet.DataVals
        ' iCount comes from the server apart from the arrays; a consumer that indexes by iCount
        ' relies on both arrays holding that many entries.
        iCount = oRet.NumDataItems
        oFrontImage = oRet.Image
        Return 0
ErrorHandler:
        Return FPSError("FPSSearchFetchResult", Err.Number & " - " & Err.Description)
    End Function

    ''' <summary>
    ''' Builds the message from the class and method name and returns 1, so each failure path is a
    ''' single Return; m_sLastError is shared with the other part of the class and read by
    ''' LastError.
    ''' </summary>
    Private Function FPSError(ByVal sMethod As String, ByVal sError As String) As Integer
        m_sLastError = "clsMUGPDACommXML." & sMethod & ": " & sError
        Return 1
    End Function

    ''' <summary>
    ''' A new proxy per call takes CommURL as it is at that moment, so CommURL must be set before
    ''' the first FPS call.
    ''' </summary>
    Private Function NewFPSService() As FPS.FPSWebService
        NewFPSService = New FPS.FPSWebService
        ' Assigning to the function name sets the return value, so callers get the proxy with its
        ' Url already set.
        NewFPSService.Url = CommURL
    End Function
End Class
