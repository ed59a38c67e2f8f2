Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the built stand-in server (bin/server/bin/MUGServer.exe, built by build.sh) on a free
''' port of 127.0.0.1 with a fresh temp copy of stubs/server/data, and stops it on Dispose.
''' Use it as an xunit class fixture: Implements IClassFixture(Of ServerFixture).
''' </summary>
Public Class ServerFixture
    Implements IDisposable

    Public ReadOnly Port As Integer = FreePort()
    Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "mugserver-" & Guid.NewGuid().ToString("N"))
    Private m_oProcess As Process

    Public Sub New()
        Dim sRoot As String = RepoRoot()
        CopyFolder(Path.Combine(sRoot, "stubs/server/data"), DataFolder)
        Dim oStart As New ProcessStartInfo("mono", """" & Path.Combine(sRoot, "bin/server/bin/MUGServer.exe") & """ " & Port & " """ & DataFolder & """")
        oStart.UseShellExecute = False
        oStart.EnvironmentVariables("MONO_IOMAP") = "all"
        m_oProcess = Process.Start(oStart)
        For i As Integer = 1 To 300
            If m_oProcess.HasExited Then Throw New Exception("The stand-in server exited with code " & m_oProcess.ExitCode)
            Try
                Using oClient As New TcpClient("127.0.0.1", Port)
                End Using
                Exit Sub
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Dispose()
        Throw New Exception("The stand-in server did not start on port " & Port)
    End Sub

    ''' <summary>The server's address of a path, e.g. Url("/MUGRemoteServer/MUGRemoteService.asmx").</summary>
    Public Function Url(ByVal sPath As String) As String
        Return "http://127.0.0.1:" & Port & sPath
    End Function

    Public ReadOnly Property ServiceUrl() As String
        Get
            Return Url("/MUGRemoteServer/MUGRemoteService.asmx")
        End Get
    End Property

    ''' <summary>A port of 127.0.0.1 that nothing listens on (also the address of a stopped server).</summary>
    Public Shared Function FreePort() As Integer
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        FreePort = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
    End Function

    Public Shared Function RepoRoot() As String
        Dim sDir As String = Path.GetDirectoryName(GetType(ServerFixture).Assembly.Location)
        While Not File.Exists(Path.Combine(sDir, "Biometric.sln"))
            sDir = Path.GetDirectoryName(sDir)
        End While
        Return sDir
    End Function

    Private Shared Sub CopyFolder(ByVal sFrom As String, ByVal sTo As String)
        Directory.CreateDirectory(sTo)
        For Each sFile As String In Directory.GetFiles(sFrom)
            File.Copy(sFile, Path.Combine(sTo, Path.GetFileName(sFile)))
        Next
        For Each sDir As String In Directory.GetDirectories(sFrom)
            CopyFolder(sDir, Path.Combine(sTo, Path.GetFileName(sDir)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_oProcess.HasExited Then m_oProcess.Kill()
        m_oProcess.WaitForExit()
        If Directory.Exists(DataFolder) Then Directory.Delete(DataFolder, True)
    End Sub
End Class
