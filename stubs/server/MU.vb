' Stand-in for the MU update service (/mu/mu.asmx; /MUGRemoteServer/MU/MU.asmx) that
' clsMUGPDAWebMU calls: the update files of an application are the files of the folder
' mu/<appName> in the data folder. Each check is logged in mu/checks.csv (DeviceId, AppName, Time).
Imports System.Web.Services

Namespace MU
    <WebService(Namespace:="http://tempuri.org/")>
    Public Class MU
        Inherits WebService

        ' One line per update file: its MD5 (32 hex digits), a space, its name. None for an unknown application.
        <WebMethod()>
        Public Function GetFileList(ByVal sDeviceId As String, ByVal sAppName As String) As String()
            Dim oLines As New List(Of String)
            SyncLock ServerData.Lock
                Dim sDir As String = Path.Combine(ServerData.Folder, "mu", sAppName)
                If Directory.Exists(sDir) Then
                    For Each sFile As String In Directory.GetFiles(sDir)
                        oLines.Add(BitConverter.ToString(System.Security.Cryptography.MD5.Create().ComputeHash(File.ReadAllBytes(sFile))).Replace("-", "") & " " & Path.GetFileName(sFile))
                    Next
                End If
                Directory.CreateDirectory(Path.Combine(ServerData.Folder, "mu"))
                ServerData.AppendRow("mu/checks.csv", {"DeviceId", "AppName", "Time"}, {sDeviceId, sAppName, DateTime.Now.ToString("s")})
            End SyncLock
            Return oLines.ToArray()
        End Function

        <WebMethod()>
        Public Function GetFile(ByVal sAppName As String, ByVal sFileName As String) As Byte()
            SyncLock ServerData.Lock
                Return File.ReadAllBytes(Path.Combine(ServerData.Folder, "mu", sAppName, sFileName))
            End SyncLock
        End Function
    End Class
End Namespace
