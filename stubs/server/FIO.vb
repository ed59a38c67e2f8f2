' Stand-in for the FIO file service (/fio/fio.asmx; /MUGRemoteServer/FIO/FIO.asmx) that
' clsMUGPDAWebFIO calls: it serves the files of the folder fio in the data folder (the server
' settings files FingerLookup and LandeVo read). bMapPath True names a file of that folder, False a
' full path on this machine.
Imports System.Web.Services

Namespace FIO
    <WebService(Namespace:="http://tempuri.org/")>
    Public Class FIO
        Inherits WebService

        Private Shared Function FullName(ByVal bMapPath As Boolean, ByVal sFileName As String) As String
            If bMapPath Then Return Path.Combine(ServerData.Folder, "fio", sFileName)
            Return sFileName
        End Function

        <WebMethod()>
        Public Function FileExists(ByVal bMapPath As Boolean, ByVal sFileName As String) As Boolean
            SyncLock ServerData.Lock
                Return File.Exists(FullName(bMapPath, sFileName))
            End SyncLock
        End Function

        <WebMethod()>
        Public Function ReadFile(ByVal bMapPath As Boolean, ByVal sFileName As String) As Byte()
            SyncLock ServerData.Lock
                Return File.ReadAllBytes(FullName(bMapPath, sFileName))
            End SyncLock
        End Function
    End Class
End Namespace
