Imports MUGPDACommXML

''' <summary>
''' xUnit shares one ServerFixture across these tests but builds a new FPSTests, and so a new
''' client, for each test.
''' </summary>
Public Class FPSTests
    Implements IClassFixture(Of ServerFixture)

    Private ReadOnly m_oServer As ServerFixture
    Private ReadOnly m_oComm As New clsMUGPDACommXML

    Public Sub New(ByVal oServer As ServerFixture)
        m_oServer = oServer
        m_oComm.CommURL = oServer.Url("/FPS/FPS.asmx")
    End Sub

    ''' <summary>
    ''' Folds the return code, the ByRef warning flag and the message into one
    ''' "code:warning:message" string so one assertion checks all three; a logon with no warning
    ''' gives "0:False:".
    ''' </summary>
    Private Function Logon(ByVal sUser As String, ByVal sPassword As String) As String
        Dim bWarning As Boolean, sMsg As String = ""
        Return m_oComm.FPSUserLogon(sUser, sPassword, bWarning, sMsg) & ":" & bWarning & ":" & sMsg
    End Function

    <Fact> Public Sub LogonChecksThePasswordAndSendsTheWarningWhichAChangeClears()
        ' The user name is matched whatever its case but the password is not: "OFFICER1" logs on
        ' with "secret1", while "Secret1" is refused with code 1.
        Assert.Equal("0:False:", Logon("OFFICER1", "secret1"))
        Assert.Equal("1:False:", Logon("officer1", "Secret1"))
        Assert.Equal("clsMUGPDACommXML.FPSUserLogon: Invalid user name or password.", m_oComm.LastError)
        ' A password near expiry still logs on with code 0; the warning comes only through the
        ' flag and the message.
        Assert.Equal("0:True:Your password will expire in 5 days.", Logon("officer3", "secret3"))
        Assert.Equal(1, m_oComm.FPSChangePassword("officer3", "wrong", "new3"))
        Assert.Equal("clsMUGPDACommXML.FPSChangePassword: Invalid user name or old password.", m_oComm.LastError)
        ' After a successful change the old password is refused and the new one logs on without
        ' the expiry warning.
        Assert.Equal(0, m_oComm.FPSChangePassword("officer3", "secret3", "new3"))
        Assert.Equal("1:False:", Logon("officer3", "secret3"))
        Assert.Equal("0:False:", Logon("officer3", "new3"))
    End Sub

    <Fact> Public Sub DeviceIsPendingUntilItsFlagIsCleared()
        Dim bPending As Boolean
        ' Before DEV42 is registered, the results call fails with code 1 and names the device in
        ' LastError.
        Assert.Equal(1, m_oComm.FPSRegisterDeviceResults("DEV42", bPending))
        Assert.Contains("Device DEV42 is not registered.", m_oComm.LastError)
        Assert.Equal(0, m_oComm.FPSRegisterDevice("PDA42", "MC75", "officer1", "DEV42", "MC75"))
        Assert.Equal(0, m_oComm.FPSRegisterDeviceResults("DEV42", bPending))
        Assert.True(bPending)
        Dim sDevices As String = Path.Combine(m_oServer.DataFolder, "fps/devices.csv")
        ' Clears the pending flag by rewriting every ",True" in the device file to ",False"; the
        ' next results call then reports the device as not pending.
        File.WriteAllText(sDevices, File.ReadAllText(sDevices).Replace(",True", ",False"))
        Assert.Equal(0, m_oComm.FPSRegisterDeviceResults("DEV42", bPending))
        Assert.False(bPending)
    End Sub

    ' Submits the prints and polls until the search ends; gives its id and hit count.
    Private Function Search(ByVal oPrint1() As Byte, ByVal oPrint2() As Byte, ByRef sSearchId As String) As Integer
        Dim bSearching As Boolean = True, iHits As Integer = -1
        ' The first print goes as finger code 7 and the second as 0; FPSSearch fills sSearchId,
        ' which every later status and fetch call needs.
        Assert.Equal(0, m_oComm.FPSSearch(oPrint1, 7, oPrint2, 0, "PDA42", "DEV42", "officer1", sSearchId))
        Assert.Equal(0, m_oComm.FPSSearchStatus(sSearchId, bSearching, iHits))
        Assert.True(bSearching)
        Dim iTries As Integer = 0
        ' Polls every 500 ms for at most 40 tries, about 20 seconds; a search still running then
        ' gives the last hit count reported.
        While bSearching AndAlso iTries < 40
            iTries += 1
            Threading.Thread.Sleep(500)
            Assert.Equal(0, m_oComm.FPSSearchStatus(sSearchId, bSearching, iHits))
        End While
        Return iHits
    End Function

    <Fact> Public Sub SearchHitsTheRecordWhosePrintEqualsASubmittedOne()
        Dim sRecord As String = Path.Combine(m_oServer.DataFolder, "fps/records/1")
        Dim oPrint() As Byte = File.ReadAllBytes(Path.Combine(sRecord, "RI.bmp"))
        Dim sSearchId As String = ""
        ' A one-byte print plus the record's own RI.bmp yields exactly one hit.
        Assert.Equal(1, Search(New Byte() {255}, oPrint, sSearchId))
        Dim sFields() As String = Nothing, sValues() As String = Nothing, iCount As Integer, oFront() As Byte = Nothing
        ' Hits are numbered from 1: hit 1 gives the record's three fields and its front image, and
        ' asking for hit 2 of this one-hit search fails with code 1.
        Assert.Equal(0, m_oComm.FPSSearchFetchResult(sSearchId, 1, sFields, sValues, iCount, oFront))
        Assert.Equal(3, iCount)
        Assert.Equal(New String() {"Name", "Date of Birth", "Record Number"}, sFields)
        Assert.Equal("DOE JOHN", sValues(0))
        Assert.Equal(File.ReadAllBytes(Path.Combine(sRecord, "front.jpg")), oFront)
        Assert.Equal(1, m_oComm.FPSSearchFetchResult(sSearchId, 2, sFields, sValues, iCount, oFront))
        Assert.Contains("has no hit 2", m_oComm.LastError)

        ' Flipping the lowest bit of the last byte makes the print differ by one bit, and the
        ' search then finds no record.
        oPrint(oPrint.Length - 1) = CByte(oPrint(oPrint.Length - 1) Xor 1)
        Assert.Equal(0, Search(oPrint, New Byte() {255}, sSearchId))
    End Sub

    <Fact> Public Sub CallsFailWithTheReasonWhenTheServerIsStopped()
        ' Points this test's client at a local port from ServerFixture.FreePort, so the call has
        ' no server to answer it.
        m_oComm.CommURL = "http://127.0.0.1:" & ServerFixture.FreePort() & "/fps/fps.asmx"
        Assert.Equal(1, m_oComm.FPSSearch(New Byte() {1}, 1, New Byte() {1}, 0, "", "", "", ""))
        ' LastError gives the method name, the code 5 and then the reason text.
        Assert.StartsWith("clsMUGPDACommXML.FPSSearch: 5 - ", m_oComm.LastError)
    End Sub
End Class
