' Tests of 012 LandeVo's main form: its background submit job against the stand-in server, and its
' rules for the first review description and for "no hit" responses.
Imports System.Reflection

Public Class LandeVoTests
    Implements IClassFixture(Of ServerFixture)

    Private Const FLAGS As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly m_oServer As ServerFixture
    Private ReadOnly m_sFolder As String = Path.Combine(Path.GetTempPath(), "landevo-" & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal oServer As ServerFixture)
        m_oServer = oServer
    End Sub

    ' The form with its record store (012's schema) in a temp folder, as DisplayInit sets it up.
    Private Function NewForm(ByRef oDB As MUGPDAXMLDB.clsMUGPDAXMLDB) As LandeVo.frmLandeVo
        Directory.CreateDirectory(m_sFolder)
        File.Copy(Path.Combine(ServerFixture.RepoRoot(), "012_LandeVo/src/XMLDBSchema_FLRapidID.xml"), Path.Combine(m_sFolder, "XMLDBSchema_FLRapidID.xml"), True)
        oDB = New MUGPDAXMLDB.clsMUGPDAXMLDB()
        oDB.Path = m_sFolder & "/"
        oDB.SchemaFileName = "XMLDBSchema_FLRapidID.xml"
        oDB.DBFileName = "XMLDB_FLRapidID.xml"
        Assert.Equal(0, oDB.Init())
        NewForm = New LandeVo.frmLandeVo()
        GetType(LandeVo.frmLandeVo).GetField("m_oDB", FLAGS).SetValue(NewForm, oDB)
        GetType(LandeVo.frmLandeVo).GetField("m_sImagesPath", FLAGS).SetValue(NewForm, m_sFolder & "/")
    End Function

    Private Shared Function Run(ByVal oForm As LandeVo.frmLandeVo, ByVal sMethod As String, ByVal ParamArray oArgs() As Object) As Object
        Return GetType(LandeVo.frmLandeVo).GetMethod(sMethod, FLAGS).Invoke(oForm, oArgs)
    End Function

    Private Shared Function Value(ByVal oDB As MUGPDAXMLDB.clsMUGPDAXMLDB, ByVal sField As String, ByVal oRow() As Object) As Object
        Assert.Equal(0, oDB.GetFieldValue(sField, Value, oRow))
    End Function

    <Fact>
    Public Sub SubmitJobSendsAWaitingRecordAndStoresTheServersAnswer()
        File.AppendAllText(Path.Combine(m_oServer.DataFolder, "rapidid/devices.csv"), "DEV-1,SER1,FL0370100,FL0370101,MNEM00001,MC75,Unknown,003,officer1,,1" & vbLf)
        Dim oDB As MUGPDAXMLDB.clsMUGPDAXMLDB = Nothing
        Dim oForm As LandeVo.frmLandeVo = NewForm(oDB)
        Dim oRemote As Object = New LandeVo.MUGRemoteServer.MUGRemoteService()
        oRemote.Url = m_oServer.ServiceUrl
        For Each oSet As Object() In New Object()() {New Object() {"m_oRemoteServer", oRemote}, New Object() {"m_sU_ID", "U1001"}, _
                New Object() {"m_sDeviceIdentifier", "DEV-1"}, New Object() {"m_sRFPCode", "003"}, New Object() {"m_sSettings", "1100111"}}
            GetType(LandeVo.frmLandeVo).GetField(CStr(oSet(0)), FLAGS).SetValue(oForm, oSet(1))
        Next
        CType(GetType(LandeVo.frmLandeVo).GetProperty("m_oConnectivityCheck", FLAGS).GetValue(oForm, Nothing), LandeVo.clsBWConnectivityCheck).Connectivity = True
        ' A record as Test Prints leaves it: waiting to send, its prints in the images folder
        Dim oRow(oDB.NumFields() - 1) As Object
        oDB.SetFieldValue("Status", "Waiting to send", oRow)
        For i As Integer = 1 To 2
            File.Copy(Path.Combine(m_oServer.DataFolder, "rapidid/records/RIDHIT/RIDHIT_" & (i + 6) & ".BMP"), Path.Combine(m_sFolder, "p" & i & ".bmp"))
            oDB.SetFieldValue("Print0" & i & "FileName", "p" & i & ".bmp", oRow)
        Next
        oDB.InsertRow(oRow)

        Dim e As New MUGPDABackgroundWorker.DoWorkEventArgs()
        Run(oForm, "bwSubmit_DoWork", Nothing, e)

        Assert.True(CBool(e.Result))
        Dim oSent() As Object = Nothing
        oDB.RetrieveRowByKey(1, oSent, False)
        Assert.Equal(New Object() {"New response", "HIT", "Hit (VALVARO)", "Needs Review", "FL00012345"}, _
            New Object() {Value(oDB, "Status", oSent), Value(oDB, "Message", oSent), Value(oDB, "Result", oSent), Value(oDB, "ReviewDescription", oSent), Value(oDB, "SID", oSent)})
        Assert.StartsWith("RID", CStr(Value(oDB, "TCN", oSent)))
        Assert.Null(Value(oDB, "Print01", oSent))
        oForm.Dispose()
        Directory.Delete(m_sFolder, True)
    End Sub

    <Theory>
    <InlineData("NO HIT", False, "No Match")>
    <InlineData("Ambiguous identity", False, "Other")>
    <InlineData("REG_ERR 12", False, "Other")>
    <InlineData("Search error, no HIT", False, "Other")>
    <InlineData("HIT", True, "Other")>
    <InlineData("Hit", False, "Needs Review")>
    <InlineData("PENDING", False, "")>
    Public Sub FirstReviewDescriptionFollowsTheMessage(ByVal sMessage As String, ByVal bTest As Boolean, ByVal sReview As String)
        Dim oDB As MUGPDAXMLDB.clsMUGPDAXMLDB = Nothing
        Dim oForm As LandeVo.frmLandeVo = NewForm(oDB)
        Dim oRow(oDB.NumFields() - 1) As Object
        oDB.SetFieldValue("Message", sMessage, oRow)
        oDB.SetFieldValue("ReviewDescription", "old", oRow)

        Assert.Equal(0, CInt(Run(oForm, "HandleInitialReviewSet", oRow, bTest)))
        Assert.Equal(sReview, Value(oDB, "ReviewDescription", oRow))
        oForm.Dispose()
        Directory.Delete(m_sFolder, True)
    End Sub

    <Theory>
    <InlineData(" no_record ", True)>
    <InlineData("No Hit", True)>
    <InlineData("NO HIT FOUND", False)>
    <InlineData("HIT", False)>
    Public Sub NoHitMessagesAreTheListedOnesWhole(ByVal sMessage As String, ByVal bNoHit As Boolean)
        Using oForm As New LandeVo.frmLandeVo()
            Assert.Equal(bNoHit, CBool(Run(oForm, "IsResponseNoHitMessage", sMessage)))
        End Using
    End Sub
End Class
