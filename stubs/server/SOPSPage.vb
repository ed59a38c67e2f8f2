' Stand-in for the state's sex offender registry web page that LandeVo's SORWA button opens
' (SOPSURL.info's "SOPS URL" with the record's SID appended), served at /SOPS/Offender.ashx?SID=<SID>.
' It lists the fields of the enrolled records (data folder's rapidid/records/*/fields.csv) whose SID
' is the one asked for.
Imports System.Web

Namespace SOPS
    Public Class OffenderPage
        Implements IHttpHandler

        Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
            Get
                Return False
            End Get
        End Property

        Public Sub ProcessRequest(ByVal oContext As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim sSID As String = If(oContext.Request.QueryString("SID"), "")
            Dim oHtml As New System.Text.StringBuilder("<html><head><title>Sex Offender Registry: " & HttpUtility.HtmlEncode(sSID) & "</title></head><body>")
            Dim iFound As Integer = 0
            SyncLock ServerData.Lock
                Dim sRecords As String = Path.Combine(ServerData.Folder, "rapidid/records")
                If Directory.Exists(sRecords) Then
                    For Each sDir As String In Directory.GetDirectories(sRecords)
                        Dim oFields As List(Of Dictionary(Of String, String)) = ServerData.ReadTable("rapidid/records/" & Path.GetFileName(sDir) & "/fields.csv")
                        If Not oFields.Exists(Function(f) f("Field") = "SID" AndAlso f("Value") <> "" AndAlso String.Compare(f("Value"), sSID, True) = 0) Then Continue For
                        iFound += 1
                        oHtml.Append("<h1>Registered offender " & HttpUtility.HtmlEncode(sSID) & "</h1><table>")
                        For Each oField As Dictionary(Of String, String) In oFields
                            oHtml.Append("<tr><td>" & HttpUtility.HtmlEncode(oField("Field")) & "</td><td>" & HttpUtility.HtmlEncode(oField("Value")) & "</td></tr>")
                        Next
                        oHtml.Append("</table>")
                    Next
                End If
            End SyncLock
            If iFound = 0 Then
                oContext.Response.StatusCode = 404
                oHtml.Append("<h1>No registered offender with SID " & HttpUtility.HtmlEncode(sSID) & "</h1>")
            End If
            oContext.Response.ContentType = "text/html"
            oContext.Response.Write(oHtml.Append("</body></html>").ToString())
        End Sub
    End Class
End Namespace
