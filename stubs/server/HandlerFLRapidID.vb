' Stand-in for the server-side Rapid ID handler that LandeVo reaches through
' MUGRemoteService.HandleRequest ("MUGRemoteServerHandlerFLRapidID.clsMUGRemoteServerHandlerFLRapidID"),
' with the state's identification system behind it. Data, in the data folder's rapidid/ subfolder:
'   users.csv        UserName,Password,U_ID,AllowPasswordChange,Expired,ExpiresInDays,Settings,RFPCode,
'                    AvailableSettings,AvailableRFPs (1/0 flags; ExpiresInDays empty = no warning; a
'                    password change clears Expired and ExpiresInDays; Settings/RFPCode are the
'                    user's last submitted ones)
'   devices.csv      DeviceIdentifier,SerialNumber,AgencyORI,DeviceORI,DeviceMnemonic,Hardware,
'                    FalconUserID,DeviceType,UserName,Registered,Active (Active 0 refuses submissions)
'   reviewdescriptions.csv  Description,IsHit,IsArrest
'   transactions.csv TCN,Time,UserName,DeviceIdentifier,RFP,Settings,Record,Message,RISCResult and
'                    the review columns that ReviewTransactionWithRefNum fills
'   records/<name>/  one enrolled record: its prints (*.BMP) and fields.csv (Field,Value), the values
'                    a search that hits it answers with (Message, FBI, SID, RISCResult, ...)
Namespace MUGRemoteServerHandlerFLRapidID
    Public Class clsMUGRemoteServerHandlerFLRapidID

        Private Const USERS As String = "rapidid/users.csv"
        Private Const DEVICES As String = "rapidid/devices.csv"
        Private Const TRANSACTIONS As String = "rapidid/transactions.csv"
        Private Shared ReadOnly s_sRISCRFPs() As String = {"009", "013", "015", "016"}

        ' oArgs: 0 user, 1 password, 2 (out) U_ID, 3 (out) allow password change, 4 (out) expired,
        ' 5 (out) expiry warning, 6 (out) warning message.
        Public Function LoginEx(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim oUser As Dictionary(Of String, String) = FindRow(ServerData.ReadTable(USERS), "UserName", CStr(oArgs(0)))
            If oUser Is Nothing OrElse oUser("Password") <> CStr(oArgs(1)) Then
                sLastError = "Server Error Msg: Invalid user name or password."
                Return 1
            End If
            oArgs(2) = oUser("U_ID")
            oArgs(3) = (oUser("AllowPasswordChange") = "1")
            oArgs(4) = (oUser("Expired") = "1")
            oArgs(5) = (oUser("ExpiresInDays") <> "")
            oArgs(6) = If(oUser("ExpiresInDays") = "", "", "Your password will expire in " & oUser("ExpiresInDays") & " days.")
            Return 0
        End Function

        ' oArgs: 0 user, 1 U_ID, 2 old password (as ElviZo's password form returns it), 3 new password.
        Public Function ChangePassword(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim oUsers As List(Of Dictionary(Of String, String)) = ServerData.ReadTable(USERS)
            Dim oUser As Dictionary(Of String, String) = FindRow(oUsers, "U_ID", CStr(oArgs(1)))
            If oUser Is Nothing OrElse String.Compare(oUser("UserName"), CStr(oArgs(0)), True) <> 0 Then
                sLastError = "Server Error Msg: Unknown user."
                Return 1
            End If
            If oUser("AllowPasswordChange") <> "1" Then
                sLastError = "Server Error Msg: This user may not change the password."
                Return 1
            End If
            If CStr(oArgs(2)) <> oUser("Password") Then
                sLastError = "Server Error Msg: The old password is wrong."
                Return 1
            End If
            If CStr(oArgs(3)) = "" Then
                sLastError = "Server Error Msg: The new password is empty."
                Return 1
            End If
            oUser("Password") = CStr(oArgs(3))
            oUser("Expired") = "0"
            oUser("ExpiresInDays") = ""
            ServerData.WriteTable(USERS, ServerData.ReadColumns(USERS), oUsers)
            Return 0
        End Function

        ' oArgs: 0 (out) "Description,IsHit,IsArrest,Description,IsHit,IsArrest,...".
        Public Function RetrieveReviewDescriptions(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim sValues As New List(Of String)
            For Each oRow As Dictionary(Of String, String) In ServerData.ReadTable("rapidid/reviewdescriptions.csv")
                sValues.AddRange(New String() {oRow("Description"), oRow("IsHit"), oRow("IsArrest")})
            Next
            oArgs(0) = String.Join(",", sValues.ToArray())
            Return 0
        End Function

        ' oArgs: 0 U_ID, 1 (out) settings, 2 (out) RFP code, 3 (out) available settings, 4 (out) available RFPs.
        Public Function RetrieveUserSettings(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim oUser As Dictionary(Of String, String) = FindRow(ServerData.ReadTable(USERS), "U_ID", CStr(oArgs(0)))
            If oUser Is Nothing Then
                sLastError = "Server Error Msg: Unknown user."
                Return 1
            End If
            oArgs(1) = oUser("Settings")
            oArgs(2) = oUser("RFPCode")
            oArgs(3) = oUser("AvailableSettings")
            oArgs(4) = oUser("AvailableRFPs")
            Return 0
        End Function

        ' oArgs: 0 U_ID, 1 agency ORI, 2 device ORI, 3 mnemonic, 4 hardware, 5 serial number,
        ' 6 Falcon user id, 7 device type, 8 (out) device identifier. A serial number registered
        ' before keeps its identifier and is made active again.
        Public Function RegisterDeviceVersion300(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim oUser As Dictionary(Of String, String) = FindRow(ServerData.ReadTable(USERS), "U_ID", CStr(oArgs(0)))
            If oUser Is Nothing Then
                sLastError = "Server Error Msg: Unknown user."
                Return 1
            End If
            Dim sColumns() As String = {"DeviceIdentifier", "SerialNumber", "AgencyORI", "DeviceORI", "DeviceMnemonic", "Hardware", "FalconUserID", "DeviceType", "UserName", "Registered", "Active"}
            Dim oDevices As List(Of Dictionary(Of String, String)) = ServerData.ReadTable(DEVICES)
            Dim oDevice As Dictionary(Of String, String) = FindRow(oDevices, "SerialNumber", CStr(oArgs(5)))
            If oDevice Is Nothing Then
                oDevice = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                oDevice("DeviceIdentifier") = CStr(oArgs(2)) & "-" & (oDevices.Count + 1).ToString("0000")
                oDevices.Add(oDevice)
            End If
            oDevice("SerialNumber") = CStr(oArgs(5))
            oDevice("AgencyORI") = CStr(oArgs(1))
            oDevice("DeviceORI") = CStr(oArgs(2))
            oDevice("DeviceMnemonic") = CStr(oArgs(3))
            oDevice("Hardware") = CStr(oArgs(4))
            oDevice("FalconUserID") = CStr(oArgs(6))
            oDevice("DeviceType") = CStr(oArgs(7))
            oDevice("UserName") = oUser("UserName")
            oDevice("Registered") = DateTime.Now.ToString("s")
            oDevice("Active") = "1"
            ServerData.WriteTable(DEVICES, sColumns, oDevices)
            oArgs(8) = oDevice("DeviceIdentifier")
            Return 0
        End Function

        ' oArgs: 0 U_ID, 1 test flag, 2 agency ORI, 3 device ORI, 4 mnemonic, 5 device identifier,
        ' 6 hardware, 7 RFP code, 8 settings, 9 the row's field names (",Name,Name,..."), 10 the row
        ' (Object(), prints as bytes). The row comes back with TCN, Message and the fields of the
        ' enrolled record one of whose prints equals a submitted print ("NO HIT" when none does);
        ' RISC fields only for a RISC RFP. For a Match (settings starting with "2") the record's
        ' field of the row's match key (SID, DOC or FBI, the one the row holds) must also equal the
        ' row's value.
        Public Function SubmitAndWaitVersion300(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim oUsers As List(Of Dictionary(Of String, String)) = ServerData.ReadTable(USERS)
            Dim oUser As Dictionary(Of String, String) = FindRow(oUsers, "U_ID", CStr(oArgs(0)))
            If oUser Is Nothing Then
                sLastError = "Server Error Msg: Unknown user."
                Return 1
            End If
            Dim oDevice As Dictionary(Of String, String) = FindRow(ServerData.ReadTable(DEVICES), "DeviceIdentifier", CStr(oArgs(5)))
            If oDevice Is Nothing OrElse oDevice("Active") <> "1" Then
                sLastError = "Server Error Msg: Device " & CStr(oArgs(5)) & " is not registered or not active."
                Return 1
            End If
            Dim sNames() As String = CStr(oArgs(9)).TrimStart(","c).Split(","c)
            Dim oRow() As Object = CType(oArgs(10), Object())
            Dim oPrints As New List(Of Byte())
            For i As Integer = 0 To sNames.Length - 1
                If sNames(i).StartsWith("Print0") AndAlso TypeOf oRow(i) Is Byte() Then oPrints.Add(CType(oRow(i), Byte()))
            Next
            If oPrints.Count = 0 Then
                sLastError = "Server Error Msg: The transaction holds no print."
                Return 1
            End If
            Dim bRISC As Boolean = Array.IndexOf(s_sRISCRFPs, CStr(oArgs(7))) >= 0
            Dim oFields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim sMatchKey As String = Nothing, sMatchValue As String = Nothing
            If CStr(oArgs(8)).StartsWith("2") Then
                sMatchKey = ""
                For Each sKey As String In New String() {"SID", "DOC", "FBI"}
                    Dim iKey As Integer = Array.IndexOf(sNames, sKey)
                    If iKey >= 0 AndAlso CStr(oRow(iKey)) <> "" Then sMatchKey = sKey : sMatchValue = CStr(oRow(iKey)) : Exit For
                Next
            End If
            Dim sRecord As String = FindRecord(oPrints, sMatchKey, sMatchValue)
            If sRecord <> "" Then
                For Each oField As Dictionary(Of String, String) In ServerData.ReadTable("rapidid/records/" & sRecord & "/fields.csv")
                    oFields(oField("Field")) = oField("Value")
                Next
            End If
            If Not oFields.ContainsKey("Message") Then oFields("Message") = "NO HIT"
            If bRISC AndAlso Not oFields.ContainsKey("RISCResult") Then oFields("RISCResult") = "G"
            Dim oTransactions As List(Of Dictionary(Of String, String)) = ServerData.ReadTable(TRANSACTIONS)
            oFields("TCN") = "RID" & DateTime.Now.ToString("yyyyMMdd") & (oTransactions.Count + 1).ToString("00000")
            For i As Integer = 0 To sNames.Length - 1
                If oFields.ContainsKey(sNames(i)) AndAlso (bRISC OrElse Not sNames(i).StartsWith("RISC")) Then oRow(i) = oFields(sNames(i))
            Next
            oArgs(10) = oRow
            ServerData.AppendRow(TRANSACTIONS, New String() {"TCN", "Time", "UserName", "DeviceIdentifier", "RFP", "Settings", "Record", "Message", "RISCResult", "ReviewDescription", "ReviewCaseNumber", "ReviewReferenceNumber", "ReviewComments", "ReviewTime"}, _
                New String() {oFields("TCN"), DateTime.Now.ToString("s"), oUser("UserName"), CStr(oArgs(5)), CStr(oArgs(7)), CStr(oArgs(8)), sRecord, oFields("Message"), If(bRISC, oFields("RISCResult"), ""), "", "", "", "", ""})
            oUser("Settings") = CStr(oArgs(8))
            oUser("RFPCode") = CStr(oArgs(7))
            ServerData.WriteTable(USERS, ServerData.ReadColumns(USERS), oUsers)
            Return 0
        End Function

        ' oArgs: 0 U_ID, 1 TCN, 2 comments, 3 case number, 4 reference number, 5 review description.
        Public Function ReviewTransactionWithRefNum(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            If FindRow(ServerData.ReadTable(USERS), "U_ID", CStr(oArgs(0))) Is Nothing Then
                sLastError = "Server Error Msg: Unknown user."
                Return 1
            End If
            If FindRow(ServerData.ReadTable("rapidid/reviewdescriptions.csv"), "Description", CStr(oArgs(5))) Is Nothing Then
                sLastError = "Server Error Msg: Unknown review description " & CStr(oArgs(5)) & "."
                Return 1
            End If
            Dim oTransactions As List(Of Dictionary(Of String, String)) = ServerData.ReadTable(TRANSACTIONS)
            Dim oTransaction As Dictionary(Of String, String) = FindRow(oTransactions, "TCN", CStr(oArgs(1)))
            If oTransaction Is Nothing Then
                sLastError = "Server Error Msg: Unknown transaction " & CStr(oArgs(1)) & "."
                Return 1
            End If
            oTransaction("ReviewComments") = CStr(oArgs(2))
            oTransaction("ReviewCaseNumber") = CStr(oArgs(3))
            oTransaction("ReviewReferenceNumber") = CStr(oArgs(4))
            oTransaction("ReviewDescription") = CStr(oArgs(5))
            oTransaction("ReviewTime") = DateTime.Now.ToString("s")
            ServerData.WriteTable(TRANSACTIONS, ServerData.ReadColumns(TRANSACTIONS), oTransactions)
            Return 0
        End Function

        ' The name of the records/ folder holding a print file whose bytes equal one of oPrints, else "".
        ' With a match key (a Match), only a record whose fields.csv gives that key the match value.
        Private Function FindRecord(ByVal oPrints As List(Of Byte()), ByVal sMatchKey As String, ByVal sMatchValue As String) As String
            Dim sRecords As String = Path.Combine(ServerData.Folder, "rapidid/records")
            If Not Directory.Exists(sRecords) Then Return ""
            Dim sDirs() As String = Directory.GetDirectories(sRecords)
            Array.Sort(sDirs)
            For Each sDir As String In sDirs
                If sMatchKey IsNot Nothing Then
                    Dim oKey As Dictionary(Of String, String) = FindRow(ServerData.ReadTable("rapidid/records/" & Path.GetFileName(sDir) & "/fields.csv"), "Field", sMatchKey)
                    If oKey Is Nothing OrElse String.Compare(oKey("Value"), sMatchValue, True) <> 0 Then Continue For
                End If
                For Each sFile As String In Directory.GetFiles(sDir)
                    If String.Compare(Path.GetExtension(sFile), ".csv", True) = 0 Then Continue For
                    Dim oBytes() As Byte = File.ReadAllBytes(sFile)
                    For Each oPrint As Byte() In oPrints
                        If oPrint.Length = oBytes.Length AndAlso System.Linq.Enumerable.SequenceEqual(oPrint, oBytes) Then Return Path.GetFileName(sDir)
                    Next
                Next
            Next
            Return ""
        End Function

        Private Shared Function FindRow(ByVal oRows As List(Of Dictionary(Of String, String)), ByVal sColumn As String, ByVal sValue As String) As Dictionary(Of String, String)
            For Each oRow As Dictionary(Of String, String) In oRows
                If String.Compare(oRow(sColumn), sValue, True) = 0 Then Return oRow
            Next
            Return Nothing
        End Function
    End Class
End Namespace
