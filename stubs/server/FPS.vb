' Stand-in for the FPS web service (/fps/fps.asmx) that MUGPDACommXML's FPS.FPSWebService proxy
' calls for FingerLookup: user logon and password change, device registration, and fingerprint
' search. Its replies are the types of MUGPDACommXML's FPS/FPSWebService.asmx.vb (compiled in here
' too). Data, in the data folder's fps/ subfolder:
'   users.csv    UserName,Password,WarningMsg (a warning sent at logon, e.g. that the password
'                expires soon; a password change clears it)
'   devices.csv  DeviceId,MachineName,DeviceType,DeviceModel,UserName,Registered,Pending (a new
'                registration is Pending=True; set it to False to approve the device)
'   searches.csv ReferenceId,Time,UserName,MachineName,DeviceId,Finger1,Finger2,Hits (Hits: the
'                record ids whose prints equal a submitted print, separated by ";")
'   records/<id>/  one enrolled record: its prints (*.bmp), fields.csv (Prompt,Value) and front.jpg
' A search stays pending for SEARCH_SECONDS after it is submitted.
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace FPS
    <WebService(Namespace:=FPSWebService.NS)>
    Public Class FPSWebService
        Inherits WebService

        Public Const NS As String = "http://biometrics.example/FPS/FPSService"
        Private Const SEARCH_SECONDS As Double = 2

        <WebMethod(), SoapDocumentMethod(NS & "/UserLogon")>
        Public Function UserLogon(ByVal UserName As String, ByVal Password As String) As UserLogonRet
            UserLogon = New UserLogonRet
            SyncLock ServerData.Lock
                Dim oUser As Dictionary(Of String, String) = FindRow(ServerData.ReadTable("fps/users.csv"), "UserName", UserName)
                If oUser Is Nothing OrElse oUser("Password") <> Password Then
                    UserLogon.ErrorStr = "Invalid user name or password."
                    Return UserLogon
                End If
                UserLogon.Success = True
                UserLogon.WarningMsg = oUser("WarningMsg")
                UserLogon.Warning = (UserLogon.WarningMsg <> "")
            End SyncLock
        End Function

        <WebMethod(), SoapDocumentMethod(NS & "/ChangePassword")>
        Public Function ChangePassword(ByVal UserName As String, ByVal OldPassword As String, ByVal NewPassword As String) As Ret
            ChangePassword = New Ret
            SyncLock ServerData.Lock
                Dim oUsers As List(Of Dictionary(Of String, String)) = ServerData.ReadTable("fps/users.csv")
                Dim oUser As Dictionary(Of String, String) = FindRow(oUsers, "UserName", UserName)
                If oUser Is Nothing OrElse oUser("Password") <> OldPassword Then
                    ChangePassword.ErrorStr = "Invalid user name or old password."
                    Return ChangePassword
                End If
                oUser("Password") = NewPassword
                oUser("WarningMsg") = ""
                ServerData.WriteTable("fps/users.csv", ServerData.ReadColumns("fps/users.csv"), oUsers)
                ChangePassword.Success = True
            End SyncLock
        End Function

        ' A device registered before keeps its row (and its Pending flag).
        <WebMethod(), SoapDocumentMethod(NS & "/RegisterDevice")>
        Public Function RegisterDevice(ByVal MachineName As String, ByVal DeviceType As String, ByVal UserName As String, ByVal DeviceId As String, ByVal DeviceModel As String) As Ret
            RegisterDevice = New Ret
            SyncLock ServerData.Lock
                If FindRow(ServerData.ReadTable("fps/users.csv"), "UserName", UserName) Is Nothing Then
                    RegisterDevice.ErrorStr = "Unknown user " & UserName & "."
                    Return RegisterDevice
                End If
                If FindRow(ServerData.ReadTable("fps/devices.csv"), "DeviceId", DeviceId) Is Nothing Then
                    ServerData.AppendRow("fps/devices.csv", New String() {"DeviceId", "MachineName", "DeviceType", "DeviceModel", "UserName", "Registered", "Pending"}, _
                        New String() {DeviceId, MachineName, DeviceType, DeviceModel, UserName, DateTime.Now.ToString("s"), "True"})
                End If
                RegisterDevice.Success = True
            End SyncLock
        End Function

        <WebMethod(), SoapDocumentMethod(NS & "/RegisterDeviceResults")>
        Public Function RegisterDeviceResults(ByVal DeviceId As String) As DeviceRegistrationRet
            RegisterDeviceResults = New DeviceRegistrationRet
            SyncLock ServerData.Lock
                Dim oDevice As Dictionary(Of String, String) = FindRow(ServerData.ReadTable("fps/devices.csv"), "DeviceId", DeviceId)
                If oDevice Is Nothing Then
                    RegisterDeviceResults.ErrorStr = "Device " & DeviceId & " is not registered."
                    Return RegisterDeviceResults
                End If
                RegisterDeviceResults.Success = True
                RegisterDeviceResults.RegistrationPending = (String.Compare(oDevice("Pending"), "False", True) <> 0)
            End SyncLock
        End Function

        ' The search's hits are the records holding a print whose bytes equal Print1's or Print2's.
        <WebMethod(), SoapDocumentMethod(NS & "/Search")>
        Public Function Search(ByVal Print1() As Byte, ByVal Finger1 As Integer, ByVal Print2() As Byte, ByVal Finger2 As Integer, _
                               ByVal MachineName As String, ByVal DeviceId As String, ByVal UserName As String) As SearchRet
            Search = New SearchRet
            SyncLock ServerData.Lock
                Dim oHits As New List(Of String)
                Dim sRecords As String = Path.Combine(ServerData.Folder, "fps/records")
                Dim sDirs() As String = If(Directory.Exists(sRecords), Directory.GetDirectories(sRecords), New String() {})
                Array.Sort(sDirs, StringComparer.Ordinal)
                For Each sDir As String In sDirs
                    For Each sPrint As String In Directory.GetFiles(sDir, "*.bmp")
                        Dim oPrint() As Byte = File.ReadAllBytes(sPrint)
                        If SameBytes(oPrint, Print1) OrElse SameBytes(oPrint, Print2) Then
                            oHits.Add(Path.GetFileName(sDir))
                            Exit For
                        End If
                    Next
                Next
                Search.ReferenceId = CStr(ServerData.ReadTable("fps/searches.csv").Count + 1)
                ServerData.AppendRow("fps/searches.csv", New String() {"ReferenceId", "Time", "UserName", "MachineName", "DeviceId", "Finger1", "Finger2", "Hits"}, _
                    New String() {Search.ReferenceId, DateTime.UtcNow.ToString("o"), UserName, MachineName, DeviceId, CStr(Finger1), CStr(Finger2), String.Join(";", oHits.ToArray())})
                Search.Success = True
            End SyncLock
        End Function

        <WebMethod(), SoapDocumentMethod(NS & "/SearchResults")>
        Public Function SearchResults(ByVal ReferenceId As String) As SearchResultsRet
            SearchResults = New SearchResultsRet
            SyncLock ServerData.Lock
                Dim oSearch As Dictionary(Of String, String) = FindRow(ServerData.ReadTable("fps/searches.csv"), "ReferenceId", ReferenceId)
                If oSearch Is Nothing Then
                    SearchResults.ErrorStr = "Unknown search " & ReferenceId & "."
                    Return SearchResults
                End If
                SearchResults.Success = True
                SearchResults.SearchPending = (DateTime.UtcNow - DateTime.Parse(oSearch("Time"), Nothing, Globalization.DateTimeStyles.RoundtripKind)).TotalSeconds < SEARCH_SECONDS
                If Not SearchResults.SearchPending Then SearchResults.NumberOfHits = Hits(oSearch).Length
            End SyncLock
        End Function

        ' Hit Index (from 1) of a finished search: its record's fields and front image.
        <WebMethod(), SoapDocumentMethod(NS & "/SearchResultReturn")>
        Public Function SearchResultReturn(ByVal ReferenceId As String, ByVal Index As Integer) As SearchResultReturnRet
            SearchResultReturn = New SearchResultReturnRet
            SyncLock ServerData.Lock
                Dim oSearch As Dictionary(Of String, String) = FindRow(ServerData.ReadTable("fps/searches.csv"), "ReferenceId", ReferenceId)
                If oSearch Is Nothing Then
                    SearchResultReturn.ErrorStr = "Unknown search " & ReferenceId & "."
                    Return SearchResultReturn
                End If
                Dim sHits() As String = Hits(oSearch)
                If Index < 1 OrElse Index > sHits.Length Then
                    SearchResultReturn.ErrorStr = "Search " & ReferenceId & " has no hit " & Index & "."
                    Return SearchResultReturn
                End If
                Dim sRecord As String = "fps/records/" & sHits(Index - 1)
                Dim oFields As List(Of Dictionary(Of String, String)) = ServerData.ReadTable(sRecord & "/fields.csv")
                SearchResultReturn.NumDataItems = oFields.Count
                ReDim SearchResultReturn.DataPrompts(oFields.Count - 1)
                ReDim SearchResultReturn.DataVals(oFields.Count - 1)
                For i As Integer = 0 To oFields.Count - 1
                    SearchResultReturn.DataPrompts(i) = oFields(i)("Prompt")
                    SearchResultReturn.DataVals(i) = oFields(i)("Value")
                Next
                Dim sFront As String = Path.Combine(ServerData.Folder, sRecord & "/front.jpg")
                If File.Exists(sFront) Then SearchResultReturn.Image = File.ReadAllBytes(sFront)
                SearchResultReturn.Success = True
            End SyncLock
        End Function

        Private Shared Function Hits(ByVal oSearch As Dictionary(Of String, String)) As String()
            Return oSearch("Hits").Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        Private Shared Function SameBytes(ByVal oA() As Byte, ByVal oB() As Byte) As Boolean
            If oA Is Nothing OrElse oB Is Nothing OrElse oA.Length <> oB.Length Then Return False
            For i As Integer = 0 To oA.Length - 1
                If oA(i) <> oB(i) Then Return False
            Next
            Return True
        End Function

        ' The row whose sColumn equals sValue, without regard to case.
        Private Shared Function FindRow(ByVal oRows As List(Of Dictionary(Of String, String)), ByVal sColumn As String, ByVal sValue As String) As Dictionary(Of String, String)
            For Each oRow As Dictionary(Of String, String) In oRows
                If String.Compare(oRow(sColumn), sValue, True) = 0 Then Return oRow
            Next
            Return Nothing
        End Function
    End Class
End Namespace
