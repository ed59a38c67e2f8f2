' Stand-in for the MUGRemoteService web service (/MUGRemoteServer/MUGRemoteService.asmx) whose
' client proxy ships in MUGPDACommXML and LandeVo. HandleRequest runs method sMethod of the
' handler class named by sAssembly (a class of this server, e.g.
' MUGRemoteServerHandlerCommXML.clsMUGRemoteServerHandlerCommXML), which has the shape:
' Public Function <sMethod>(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
Imports System.Reflection
Imports System.Web.Services

Namespace MUGRemoteServer
    <WebService(Namespace:="http://tempuri.org/"), System.Xml.Serialization.XmlInclude(GetType(Object()))>
    Public Class MUGRemoteService
        Inherits WebService

        ' Connected when the server's data folder is there to serve.
        <WebMethod()>
        Public Function TestConnection() As Boolean
            Return Directory.Exists(ServerData.Folder)
        End Function

        <WebMethod()>
        Public Function HandleRequest(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim oType As Type = GetType(MUGRemoteService).Assembly.GetType(sAssembly, False, True)
            If oType Is Nothing Then
                sLastError = "Server Error Msg: Unknown handler " & sAssembly
                Return 1
            End If
            Dim oMethod As MethodInfo = oType.GetMethod(sMethod, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If oMethod Is Nothing Then
                sLastError = "Server Error Msg: Unknown method " & sAssembly & "." & sMethod
                Return 1
            End If
            Dim oCall() As Object = {oArgs, sLastError}
            Try
                SyncLock ServerData.Lock
                    HandleRequest = CInt(oMethod.Invoke(Activator.CreateInstance(oType), oCall))
                End SyncLock
            Catch ex As TargetInvocationException
                sLastError = "Server Error Msg: " & ex.InnerException.Message
                Return 1
            End Try
            oArgs = CType(oCall(0), Object())
            sLastError = CStr(oCall(1))
        End Function
    End Class
End Namespace
