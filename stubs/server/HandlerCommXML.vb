' Stand-in for the server-side handler of clsMUGPDACommXML's calls, reached through
' MUGRemoteService.HandleRequest. The stored procedures of the real database are done here on the
' data folder's files: users.csv (UserName,Password,LocationCode; an empty LocationCode fits every
' location), actionlog.csv, images.csv + images/, prints.csv + prints/.
Namespace MUGRemoteServerHandlerCommXML
    ''' <summary>
    ''' Answers the client's calls with file work: ExecuteProcedure maps each parameter's name to
    ''' its value without regard to case and branches on the lowercased procedure name. It fails
    ''' with 1 and sLastError for an unknown name or for a password update of a user it cannot find;
    ''' otherwise it returns 0 and, when asked, puts the branch's result in oArgs(5). SaveImage and
    ''' EnrollFingerprint store the bytes through ServerData.SaveFile and append a row holding that
    ''' file, the eleven ids and their own columns.
    ''' </summary>
    Public Class clsMUGRemoteServerHandlerCommXML

        Private Shared ReadOnly s_sIdColumns() As String = {"Site", "SI_ID", "UserName", "Top_D_ID", "Parent_D_ID", "D_ID", "Top_R_ID", "Parent_R_ID", "R_ID", "F_ID", "FI_ID"}

        ' oArgs: 0 procedure name, 1 returns rows, 2 has return value, 3 return type,
        ' 4 parameters (each Object() {Name, Ordinal, Output, Value}), 5 (out) return value.
        Public Function ExecuteProcedure(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim oParams As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each oParam As Object() In CType(oArgs(4), Object())
                oParams(CStr(oParam(0))) = CStr(oParam(3))
            Next
            Dim iReturn As Integer
            Select Case CStr(oArgs(0)).ToLowerInvariant()
                Case "userpasswordverify"
                    iReturn = If(FindUser(oParams) Is Nothing, 1, 0)
                Case "userpasswordupdatebyname"
                    Dim oUsers As List(Of Dictionary(Of String, String)) = ServerData.ReadTable("users.csv")
                    Dim oUser As Dictionary(Of String, String) = FindUser(oParams, oUsers, False)
                    If oUser Is Nothing Then
                        sLastError = "Server Error Msg: User " & oParams("UserName") & " not found at location " & oParams("LocationCode")
                        Return 1
                    End If
                    oUser("Password") = oParams("Password")
                    ServerData.WriteTable("users.csv", ServerData.ReadColumns("users.csv"), oUsers)
                Case "logaction"
                    ServerData.AppendRow("actionlog.csv", New String() {"Time", "LocationCode", "UserName", "Action"}, _
                        New String() {DateTime.Now.ToString("s"), oParams("LocationCode"), oParams("UserName"), oParams("Action")})
                Case Else
                    sLastError = "Server Error Msg: Unknown procedure " & CStr(oArgs(0))
                    Return 1
            End Select
            If CBool(oArgs(2)) Then oArgs(5) = CStr(iReturn)
            Return 0
        End Function

        ' oArgs: 0..10 the ids (s_sIdColumns), 11 extension, 12 compressed, 13 image bytes.
        Public Function SaveImage(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim bCompressed As Boolean = CBool(oArgs(12))
            Dim sFile As String = ServerData.SaveFile("images", "." & CStr(oArgs(11)) & If(bCompressed, ".cmp", ""), CType(oArgs(13), Byte()))
            StoreRow("images.csv", sFile, oArgs, New String() {"Extension", "Compressed"}, New String() {CStr(oArgs(11)), CStr(bCompressed)})
            Return 0
        End Function

        ' oArgs: 0..10 the ids (s_sIdColumns), 11 finger code, 12 extension, 13 print bytes.
        Public Function EnrollFingerprint(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim sFile As String = ServerData.SaveFile("prints", "." & CStr(oArgs(12)), CType(oArgs(13), Byte()))
            StoreRow("prints.csv", sFile, oArgs, New String() {"Finger", "Extension"}, New String() {CStr(oArgs(11)), CStr(oArgs(12))})
            Return 0
        End Function

        Private Sub StoreRow(ByVal sTable As String, ByVal sFile As String, ByVal oArgs() As Object, ByVal sMore() As String, ByVal sMoreValues() As String)
            Dim sColumns As New List(Of String)(New String() {"File"})
            Dim sValues As New List(Of String)(New String() {sFile})
            sColumns.AddRange(s_sIdColumns)
            For i As Integer = 0 To s_sIdColumns.Length - 1
                sValues.Add(CStr(oArgs(i)))
            Next
            sColumns.AddRange(sMore)
            sValues.AddRange(sMoreValues)
            ServerData.AppendRow(sTable, sColumns.ToArray(), sValues.ToArray())
        End Sub

        ' The users.csv row of UserName at LocationCode, and with Password when bPassword.
        Private Function FindUser(ByVal oParams As Dictionary(Of String, String), Optional ByVal oUsers As List(Of Dictionary(Of String, String)) = Nothing, Optional ByVal bPassword As Boolean = True) As Dictionary(Of String, String)
            If oUsers Is Nothing Then oUsers = ServerData.ReadTable("users.csv")
            For Each oUser As Dictionary(Of String, String) In oUsers
                If String.Compare(oUser("UserName"), oParams("UserName"), True) = 0 _
                    AndAlso (oUser("LocationCode") = "" OrElse String.Compare(oUser("LocationCode"), oParams("LocationCode"), True) = 0) _
                    AndAlso (Not bPassword OrElse oUser("Password") = oParams("Password")) Then Return oUser
            Next
            Return Nothing
        End Function
    End Class
End Namespace
