Imports MUGPDACommXML

''' <summary>
''' All tests of this class share one ServerFixture and so one data folder; a change one test makes,
''' such as a new password, stays for the others.
''' </summary>
Public Class CommXMLTests
    Implements IClassFixture(Of ServerFixture)

    Private ReadOnly m_oServer As ServerFixture

    Public Sub New(ByVal oServer As ServerFixture)
        m_oServer = oServer
    End Sub

    Private Function NewComm(ByVal sUrl As String) As clsMUGPDACommXML
        NewComm = New clsMUGPDACommXML
        NewComm.CommURL = sUrl
    End Function

    ' Runs a password procedure the way frmPassword does; gives the call's result and ReturnValue.
    Private Function RunPassword(ByVal oComm As clsMUGPDACommXML, ByVal sProc As String, ByVal sSite As String, ByVal sUser As String, ByVal sPassword As String) As String
        Dim oParams As New Collection
        oParams.Add(New clsCommDBParam("LocationCode", 1, False, sSite, Nothing, False))
        oParams.Add(New clsCommDBParam("UserName", 2, False, sUser, Nothing, False))
        oParams.Add(New clsCommDBParam("Password", 3, False, sPassword, Nothing, False))
        ' Result and ReturnValue joined by a colon: "0:1" means the call itself succeeded and the
        ' procedure answered 1, a rejection.
        Return oComm.ExecuteProcedure(sProc, False, True, return_type.MUXML_LONG, oParams) & ":" & oComm.ReturnValue
    End Function

    <Fact> Public Sub PasswordIsVerifiedRejectedAndUpdated()
        ' Mixed case and a doubled slash in the path still reach the service.
        Dim oComm As clsMUGPDACommXML = NewComm(m_oServer.Url("/mugremoteserver//MUGREMOTESERVICE.ASMX"))
        Assert.Equal("0:0", RunPassword(oComm, "UserPasswordVerify", "SITE1", "officer2", "secret2"))
        Assert.Equal("0:1", RunPassword(oComm, "UserPasswordVerify", "SITE1", "officer2", "wrong"))
        ' The right password at another site is rejected too.
        Assert.Equal("0:1", RunPassword(oComm, "UserPasswordVerify", "SITE9", "officer2", "secret2"))
        Assert.Equal("0:0", RunPassword(oComm, "UserPasswordUpdateByName", "SITE1", "officer2", "new2"))
        Assert.Equal("0:1", RunPassword(oComm, "UserPasswordVerify", "SITE1", "officer2", "secret2"))
        ' After the update the user name is matched ignoring case.
        Assert.Equal("0:0", RunPassword(oComm, "UserPasswordVerify", "SITE1", "OFFICER2", "new2"))
        Assert.Contains("officer2,new2,SITE1", File.ReadAllText(Path.Combine(m_oServer.DataFolder, "users.csv")))
    End Sub

    <Fact> Public Sub ImageAndPrintAreStoredWithTheirIds()
        Dim oComm As clsMUGPDACommXML = NewComm(m_oServer.ServiceUrl)
        Dim oImage() As Byte = {1, 2, 3, 250}
        ' Both stores must be the first in their folders, as the expected names end in 1; the
        ' image keeps its bytes as sent under a .cmp name.
        Assert.Equal(0, oComm.SaveImage("SITE1", "SI7", "officer1", "T1", "P1", "D1", "", "", "R1", "F1", "FI1", "JPEG", True, oImage))
        Assert.Equal(0, oComm.EnrollFingerprint("SITE1", "SI7", "officer1", "T1", "P1", "D1", "", "", "R2", "F1", "FI2", "RI", "WSQ", New Byte() {9, 8}))
        Assert.Equal(oImage, File.ReadAllBytes(Path.Combine(m_oServer.DataFolder, "images/1.JPEG.cmp")))
        ' Row columns are the stored path and then the call's arguments in order, with empty
        ' arguments left as empty fields.
        Assert.Contains("images/1.JPEG.cmp,SITE1,SI7,officer1,T1,P1,D1,,,R1,F1,FI1,JPEG,True", File.ReadAllText(Path.Combine(m_oServer.DataFolder, "images.csv")))
        Assert.Equal(New Byte() {9, 8}, File.ReadAllBytes(Path.Combine(m_oServer.DataFolder, "prints/1.WSQ")))
        Assert.Contains("prints/1.WSQ,SITE1,SI7,officer1,T1,P1,D1,,,R2,F1,FI2,RI,WSQ", File.ReadAllText(Path.Combine(m_oServer.DataFolder, "prints.csv")))
    End Sub

    <Fact> Public Sub TestConnectionReportsConnected()
        Dim bConnected As Boolean, sStatus As String = ""
        Assert.Equal(0, NewComm(m_oServer.ServiceUrl).TestConnection(bConnected, sStatus))
        ' TestConnection returns 0 and sets bConnected through its ByRef argument.
        Assert.True(bConnected)
    End Sub

    <Fact> Public Sub EveryCallFailsWhenTheServerIsStopped()
        ' A free port with nothing listening, so every call meets a refused connection.
        Dim oComm As clsMUGPDACommXML = NewComm("http://127.0.0.1:" & ServerFixture.FreePort() & "/MUGRemoteServer/MUGRemoteService.asmx")
        Dim bConnected As Boolean, sStatus As String = ""
        Assert.Equal(1, oComm.TestConnection(bConnected, sStatus))
        Assert.Contains("clsMUGPDACommXML.TestConnection: Error: ConnectFailure (Connection refused)", oComm.LastError)
        ' ExecuteProcedure throws instead of returning 1, so the failure is taken from the caught
        ' exception.
        Assert.Contains("ConnectFailure", Record.Exception(Function() RunPassword(oComm, "UserPasswordVerify", "SITE1", "officer2", "secret2")).Message)
        ' SaveImage and EnrollFingerprint return 1 and name themselves in LastError.
        Assert.Equal(1, oComm.SaveImage("S", "", "", "", "", "", "", "", "", "", "", "JPEG", False, New Byte() {1}))
        Assert.Contains("SaveImage", oComm.LastError)
        Assert.Equal(1, oComm.EnrollFingerprint("S", "", "", "", "", "", "", "", "", "", "", "RI", "WSQ", New Byte() {1}))
        Assert.Contains("EnrollFingerprint", oComm.LastError)
    End Sub
End Class
