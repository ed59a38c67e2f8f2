Imports MUGPDAWebFIO
Imports MUGPDAWebMU

Public Class WebFIOMUTests
    Implements IClassFixture(Of ServerFixture)

    ''' <summary>
    ''' xunit creates one ServerFixture for the whole class, so every test here talks to the same
    ''' server and shares its data folder.
    ''' </summary>
    Private ReadOnly m_oServer As ServerFixture

    Public Sub New(ByVal oServer As ServerFixture)
        m_oServer = oServer
    End Sub

    <Fact> Public Sub FIOTellsWhetherAFileExistsAndReadsIt()
        Dim oFIO As New clsMUGPDAWebFIO
        Dim bExists As Boolean
        Dim oBytes() As Byte = Nothing
        oFIO.URL = m_oServer.Url("/fio/fio.asmx")
        Assert.Equal(0, oFIO.FileExists(True, "FingerLookupServerSettings.ini", bExists))
        Assert.True(bExists)
        Assert.Equal(0, oFIO.ReadFile(True, "FingerLookupServerSettings.ini", oBytes))
        ' The bytes must match the file kept under the fio subfolder of the server's data copy.
        Assert.Equal(File.ReadAllBytes(Path.Combine(m_oServer.DataFolder, "fio/FingerLookupServerSettings.ini")), oBytes)
        ' The same service is reached through a path in another letter case and with a doubled
        ' slash.
        oFIO.URL = m_oServer.Url("/MUGREMOTESERVER//FIO/FIO.asmx")
        Assert.Equal(0, oFIO.FileExists(True, "FLRapidIDServerSettings.ini", bExists))
        ' A missing file is not an error for FileExists: it returns 0 with bExists False, while
        ' ReadFile of that file returns 1 and names the method and file in LastError.
        Assert.False(bExists)
        Assert.Equal(1, oFIO.ReadFile(True, "FLRapidIDServerSettings.ini", oBytes))
        Assert.Contains("clsMUGPDAWebFIO.ReadFile - FLRapidIDServerSettings.ini", oFIO.LastError)
    End Sub

    <Fact> Public Sub MUDownloadsOnlyChangedFilesAndPreparesTheUpdateStep()
        Dim sApp As String = Path.Combine(m_oServer.DataFolder, "mu/TestApp")
        ' The folder path ends in "/" because file names are appended to it directly below.
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "mu-" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(sApp)
        Directory.CreateDirectory(sPath)
        ' On the server, same.txt matches the local copy and changed.txt differs ("new" against
        ' "old"), so exactly one file should be fetched.
        File.WriteAllText(Path.Combine(sApp, "same.txt"), "same")
        File.WriteAllText(Path.Combine(sApp, "changed.txt"), "new")
        File.WriteAllText(sPath & "same.txt", "same")
        File.WriteAllText(sPath & "changed.txt", "old")
        Dim oMU As New clsMUGPDAWebMU
        Dim iCount As Integer, bStart As Boolean, sUpdater As String = ""
        oMU.URL = m_oServer.Url("/MUGREMOTESERVER//MU/MU.asmx")
        Try
            Assert.Equal(0, oMU.CheckForUpdates(sPath, "DEV1", "TestApp", iCount))
            Assert.Equal(1, iCount)
            ' Downloads go into a MUUpdate subfolder of the local path, not over the running
            ' files.
            Assert.Equal("new", File.ReadAllText(sPath & "MUUpdate/changed.txt"))
            ' PrepForUpdate reports whether an update step is to be started and gives the path of
            ' a script whose copy command moves MUUpdate's contents into the application folder,
            ' written without its trailing slash.
            Assert.Equal(0, oMU.PrepForUpdate(sPath & "App.exe", bStart, sUpdater))
            Assert.True(bStart)
            Assert.Contains("cp -f '" & sPath & "MUUpdate'/* '" & sPath.TrimEnd("/"c) & "'/", File.ReadAllText(sUpdater))
            ' Each check is logged on the server as a checks.csv line starting with the device and
            ' application names.
            Assert.Contains("DEV1,TestApp,", File.ReadAllText(Path.Combine(m_oServer.DataFolder, "mu/checks.csv")))

            ' Once the local copy matches the server, a second check finds 0 files and no update
            ' step is started.
            File.WriteAllText(sPath & "changed.txt", "new")
            oMU.URL = m_oServer.Url("/mu/mu.asmx")
            Assert.Equal(0, oMU.CheckForUpdates(sPath, "DEV1", "TestApp", iCount))
            Assert.Equal(0, iCount)
            Assert.Equal(0, oMU.PrepForUpdate(sPath & "App.exe", bStart, sUpdater))
            Assert.False(bStart)
        Finally
            ' Only the local folder is removed here; the server's data copy goes when the fixture
            ' is disposed.
            Directory.Delete(sPath, True)
        End Try
    End Sub

    <Fact> Public Sub BothFailWhenTheServerIsUnreachable()
        ' FreePort yields a port nothing listens on, so every request is refused.
        Dim sUrl As String = "http://127.0.0.1:" & ServerFixture.FreePort()
        Dim oFIO As New clsMUGPDAWebFIO
        Dim oMU As New clsMUGPDAWebMU
        Dim bExists As Boolean, iCount As Integer
        oFIO.URL = sUrl & "/fio/fio.asmx"
        oMU.URL = sUrl & "/mu/mu.asmx"
        ' Both classes report a failed connection by returning 1 and naming the failing method in
        ' LastError.
        Assert.Equal(1, oFIO.FileExists(True, "FingerLookupServerSettings.ini", bExists))
        Assert.Contains("clsMUGPDAWebFIO.FileExists", oFIO.LastError)
        Assert.Equal(1, oMU.CheckForUpdates(Path.GetTempPath(), "DEV1", "TestApp", iCount))
        Assert.Contains("clsMUGPDAWebMU.CheckForUpdates", oMU.LastError)
    End Sub
End Class
