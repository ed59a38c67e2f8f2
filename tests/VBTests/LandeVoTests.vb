' Tests of LandeVo's main form: its background submit job against the stand-in server, and its
' rules for the first review description and for "no hit" responses.
Imports System.Reflection

''' <summary>
''' Tests share one ServerFixture, but each gets a new instance and so its own temp folder, which
''' each test deletes at its end.
''' </summary>
Public Class LandeVoTests
    Implements IClassFixture(Of ServerFixture)

    Private Const FLAGS As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly m_oServer As ServerFixture
    ''' <summary>
    ''' A new GUID for each test instance; nothing is created there until NewForm runs.
    ''' </summary>
    Private ReadOnly m_sFolder As String = Path.Combine(Path.GetTempPath(), "landevo-" & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal oServer As ServerFixture)
        m_oServer = oServer
    End Sub

    ' The form with its record store (LandeVo's schema) in a temp folder, as DisplayInit sets it up.
    Private Function NewForm(ByRef oDB As MUGPDAXMLDB.clsMUGPDAXMLDB) As LandeVo.frmLandeVo
        Directory.CreateDirectory(m_sFolder)
        ' The real schema is copied in, overwriting any earlier copy, so the record store has
        ' LandeVo's fields.
        File.Copy(Path.Combine(ServerFixture.RepoRoot(), "src/LandeVo/XMLDBSchema_FLRapidID.xml"), Path.Combine(m_sFolder, "XMLDBSchema_FLRapidID.xml"), True)
        oDB = New MUGPDAXMLDB.clsMUGPDAXMLDB()
        ' The folder is given with a trailing slash, as is m_sImagesPath below.
        oDB.Path = m_sFolder & "/"
        oDB.SchemaFileName = "XMLDBSchema_FLRapidID.xml"
        oDB.DBFileName = "XMLDB_FLRapidID.xml"
        Assert.Equal(0, oDB.Init())
        NewForm = New LandeVo.frmLandeVo()
        ' The store and the images folder go into the form's private fields by reflection.
        GetType(LandeVo.frmLandeVo).GetField("m_oDB", FLAGS).SetValue(NewForm, oDB)
        GetType(LandeVo.frmLandeVo).GetField("m_sImagesPath", FLAGS).SetValue(NewForm, m_sFolder & "/")
    End Function

    Private Shared Function Run(ByVal oForm As LandeVo.frmLandeVo, ByVal sMethod As String, ByVal ParamArray oArgs() As Object) As Object
        Return GetType(LandeVo.frmLandeVo).GetMethod(sMethod, FLAGS).Invoke(oForm, oArgs)
    End Function

    Private Shared Function Value(ByVal oDB As MUGPDAXMLDB.clsMUGPDAXMLDB, ByVal sField As String, ByVal oRow() As Object) As Object
        ' Value, the function's own return variable, is passed ByRef, so GetFieldValue writes the
        ' field straight into the result; a nonzero code fails the test.
        Assert.Equal(0, oDB.GetFieldValue(sField, Value, oRow))
    End Function

    ' The form as DisplayInit leaves it for the submit job: logged on as officer1 on a registered
    ' device, with RFP 003 and the given settings ("1..." Search, "2..." Match).
    Private Function SubmitForm(ByRef oDB As MUGPDAXMLDB.clsMUGPDAXMLDB, ByVal sSettings As String) As LandeVo.frmLandeVo
        ' Every call appends one more DEV-1 line to the server's device file.
        File.AppendAllText(Path.Combine(m_oServer.DataFolder, "rapidid/devices.csv"), "DEV-1,SER1,FL0370100,FL0370101,MNEM00001,MC75,Unknown,003,officer1,,1" & vbLf)
        SubmitForm = NewForm(oDB)
        ' Held as Object, so its Url is set by late binding.
        Dim oRemote As Object = New LandeVo.MUGRemoteServer.MUGRemoteService()
        oRemote.Url = m_oServer.ServiceUrl
        ' Pairs of a private field name and its value, each set on the form by reflection.
        For Each oSet As Object() In New Object()() {New Object() {"m_oRemoteServer", oRemote}, New Object() {"m_sU_ID", "U1001"}, _
                New Object() {"m_sDeviceIdentifier", "DEV-1"}, New Object() {"m_sRFPCode", "003"}, New Object() {"m_sSettings", sSettings}}
            GetType(LandeVo.frmLandeVo).GetField(CStr(oSet(0)), FLAGS).SetValue(SubmitForm, oSet(1))
        Next
        ' m_oConnectivityCheck is read as a property, and its Connectivity is set to True before
        ' the job runs.
        CType(GetType(LandeVo.frmLandeVo).GetProperty("m_oConnectivityCheck", FLAGS).GetValue(SubmitForm, Nothing), LandeVo.clsBWConnectivityCheck).Connectivity = True
    End Function

    ' Runs the submit job once; gives the record's Status, Message, Result, ReviewDescription and SID.
    Private Function Submit(ByVal oForm As LandeVo.frmLandeVo, ByVal oDB As MUGPDAXMLDB.clsMUGPDAXMLDB, ByVal lKey As Long) As Object()
        Dim e As New MUGPDABackgroundWorker.DoWorkEventArgs()
        ' The job runs directly on this thread with no sender, and its result must be True.
        Run(oForm, "bwSubmit_DoWork", Nothing, e)
        Assert.True(CBool(e.Result))
        Dim oSent() As Object = Nothing
        ' The record is read back by key after the job; its TCN must start with "RID" and its
        ' Print01 field must be empty.
        oDB.RetrieveRowByKey(lKey, oSent, False)
        Assert.StartsWith("RID", CStr(Value(oDB, "TCN", oSent)))
        Assert.Null(Value(oDB, "Print01", oSent))
        Return New Object() {Value(oDB, "Status", oSent), Value(oDB, "Message", oSent), Value(oDB, "Result", oSent), Value(oDB, "ReviewDescription", oSent), Value(oDB, "SID", oSent)}
    End Function

    <Fact>
    Public Sub SubmitJobSendsAWaitingRecordAndStoresTheServersAnswer()
        Dim oDB As MUGPDAXMLDB.clsMUGPDAXMLDB = Nothing
        Dim oForm As LandeVo.frmLandeVo = SubmitForm(oDB, "1100111")
        ' A record as Test Prints leaves it: waiting to send, its prints in the images folder
        Dim oRow(oDB.NumFields() - 1) As Object
        oDB.SetFieldValue("Status", "Waiting to send", oRow)
        For i As Integer = 1 To 2
            ' RIDHIT_7 and RIDHIT_8 from the server's record folder become p1.bmp and p2.bmp in
            ' the images folder.
            File.Copy(Path.Combine(m_oServer.DataFolder, "rapidid/records/RIDHIT/RIDHIT_" & (i + 6) & ".BMP"), Path.Combine(m_sFolder, "p" & i & ".bmp"))
            oDB.SetFieldValue("Print0" & i & "FileName", "p" & i & ".bmp", oRow)
        Next
        ' The first row inserted into the new store has key 1, which Submit reads back.
        oDB.InsertRow(oRow)

        ' Expected in Submit's order: Status, Message, Result, ReviewDescription and SID; the
        ' "HIT" message sets the review to "Needs Review".
        Assert.Equal(New Object() {"New response", "HIT", "Hit (VALVARO)", "Needs Review", "FL00012345"}, Submit(oForm, oDB, 1))
        oForm.Dispose()
        Directory.Delete(m_sFolder, True)
    End Sub

    <Fact>
    Public Sub MatchRecordsGoWithOnePrintAndHitOnlyWithTheRecordsSID()
        Dim oDB As MUGPDAXMLDB.clsMUGPDAXMLDB = Nothing
        Dim oForm As LandeVo.frmLandeVo = SubmitForm(oDB, "2100111")
        ' Two records as New leaves them with Match: one print and the SID typed in frmMatchData
        File.Copy(Path.Combine(m_oServer.DataFolder, "rapidid/records/RIDHIT/RIDHIT_7.BMP"), Path.Combine(m_sFolder, "p1.bmp"))
        ' Both records send the same print and differ only in SID, so the hit below follows the
        ' SID and not the print.
        For Each sSID As String In New String() {"FL00012345", "FL00099999"}
            Dim oRow(oDB.NumFields() - 1) As Object
            oDB.SetFieldValue("Status", "Waiting to send", oRow)
            oDB.SetFieldValue("Print01FileName", "p1.bmp", oRow)
            oDB.SetFieldValue("SID", sSID, oRow)
            oDB.InsertRow(oRow)
        Next

        Assert.Equal(New Object() {"New response", "HIT", "Hit (VALVARO)", "Needs Review", "FL00012345"}, Submit(oForm, oDB, 1))
        ' The same print sent with FL00099999 comes back "NO HIT", and its review becomes "No
        ' Match".
        Assert.Equal(New Object() {"New response", "NO HIT", "No Hit", "No Match", "FL00099999"}, Submit(oForm, oDB, 2))
        oForm.Dispose()
        Directory.Delete(m_sFolder, True)
    End Sub

    ' A control of a form, by its (Friend) name.
    Private Shared Function Ctl(ByVal oForm As Form, ByVal sName As String) As Control
        ' A designer control declared WithEvents is reached through the property VB generates for
        ' it, and other controls through their field, so the property is tried first.
        Dim oProperty As PropertyInfo = oForm.GetType().GetProperty(sName, FLAGS)
        If oProperty IsNot Nothing Then Return CType(oProperty.GetValue(oForm, Nothing), Control)
        Return CType(oForm.GetType().GetField(sName, FLAGS).GetValue(oForm), Control)
    End Function

    ' Match mode takes one print (DradaRo's dialog, on a device other than an MC75): a print of the
    ' finger set as the second server finger is stored with the SID typed in frmMatchData.
    <Fact>
    Public Sub NewMatchRecordTakesAPrintOfTheSecondServerFinger()
        Dim oDB As MUGPDAXMLDB.clsMUGPDAXMLDB = Nothing
        Dim oForm As LandeVo.frmLandeVo = NewForm(oDB)
        GetType(LandeVo.frmLandeVo).GetField("m_sSettings", FLAGS).SetValue(oForm, "2100111")
        Dim sMessages As New List(Of String), bBusy As Boolean = False
        Dim oTimer As New Timer With {.Interval = 50}
        AddHandler oTimer.Tick, _
            Sub()
                ' PerformClick can open modal dialogs whose message loops fire this tick again;
                ' bBusy keeps that nested tick from re-entering.
                If bBusy Then Exit Sub
                bBusy = True
                ' ToArray takes a snapshot, since closing a form changes OpenForms during the
                ' loop.
                For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToArray()
                    ' Any form with msgbox_text is a message box; it is recorded and closed, and
                    ' the test expects none.
                    Dim oText As FieldInfo = f.GetType().GetField("msgbox_text", FLAGS)
                    If oText IsNot Nothing Then
                        sMessages.Add(CStr(oText.GetValue(f)))
                        f.Close()
                    ElseIf TypeOf f Is LandeVo.frmMatchData Then
                        Ctl(f, "txtSID").Text = "FL00012345"
                        CType(Ctl(f, "btnOK"), Button).PerformClick()
                    ElseIf TypeOf f Is DradaRo.frmFingerImport Then
                        Dim btnAction As Button = Ctl(f, "btnAction"), btnOK As Button = Ctl(f, "btnOK"), cboFinger As ComboBox = Ctl(f, "cboFinger")
                        ' The import dialog is driven one step per tick, most advanced step first:
                        ' choose RM and start, then Freeze, then OK once it is enabled.
                        If btnOK.Enabled Then
                            btnOK.PerformClick()
                        ElseIf btnAction.Text = "Freeze" Then
                            btnAction.PerformClick()
                        ElseIf btnAction.Enabled AndAlso cboFinger.Enabled Then
                            ' "RM" is the code that comes back as RightMiddle in Print01Finger.
                            cboFinger.SelectedItem = cboFinger.Items.Cast(Of MUGPDAClass.clsCode)().First(Function(c) c.Code = "RM")
                            btnAction.PerformClick()
                        End If
                    End If
                Next
                bBusy = False
            End Sub
        ' The variable is process-wide, so the Finally clears it for other tests.
        Environment.SetEnvironmentVariable("COREDLL_OEMINFO", "Acme BEU")
        Try
            oTimer.Start()
            ' Runs the New button's handler with no sender; the timer answers the dialogs it
            ' opens.
            Run(oForm, "btnNew_Click", Nothing, EventArgs.Empty)
        Finally
            oTimer.Dispose()
            Environment.SetEnvironmentVariable("COREDLL_OEMINFO", Nothing)
        End Try
        Assert.Empty(sMessages)
        Dim oRow() As Object = Nothing, bFound As Boolean
        ' The new record is the first row, with key 1.
        oDB.RetrieveRowByKey(1, oRow, bFound)
        Assert.True(bFound)
        Assert.Equal("FL00012345", Value(oDB, "SID", oRow))
        Assert.Equal(CInt(MUGPDAClass.clsFingers.Fingers.RightMiddle), CInt(Value(oDB, "Print01Finger", oRow)))
        ' The stored file name is relative to the images folder.
        Assert.True(File.Exists(Path.Combine(m_sFolder, CStr(Value(oDB, "Print01FileName", oRow)))))
        oForm.Dispose()
        Directory.Delete(m_sFolder, True)
    End Sub

    <Fact>
    Public Sub ACancelledLogonOnARegisteredDeviceLeavesTheSettingsAsTheyWere()
        ' Server URL, device registration and settings files are put beside the LandeVo assembly
        ' and removed in the Finally, so no later start sees them.
        Dim sBin As String = Path.GetDirectoryName(GetType(LandeVo.frmLandeVo).Assembly.Location)
        ' Kept to compare the file byte for byte after the cancelled start.
        Dim sSettings As String = "RFP: 009" & vbNewLine & "SearchOrMatch: 2" & vbNewLine
        File.WriteAllText(Path.Combine(sBin, "ServerURL.info"), "Server URL: " & m_oServer.ServiceUrl & vbNewLine)
        File.WriteAllText(Path.Combine(sBin, "DeviceRegistration.info"), "Agency ORI: FL0370100" & vbNewLine & "Device ORI: FL0370101" & vbNewLine & _
            "Device Mnemonic: MNEM00001" & vbNewLine & "Serial Number: SER1" & vbNewLine & "Device Identifier: DEV-1" & vbNewLine)
        File.WriteAllText(Path.Combine(sBin, "Settings.info"), sSettings)
        Try
            ' The logon dialog is the only modal form shown, and answering Cancel ends the
            ' program.
            Assert.Equal(New String() {"frmLogon: Logon"}, StartProgram(Function() New LandeVo.frmLandeVo(), DialogResult.Cancel))
            Assert.Equal(sSettings, File.ReadAllText(Path.Combine(sBin, "Settings.info")))
        Finally
            For Each sFile As String In New String() {"ServerURL.info", "DeviceRegistration.info", "Settings.info"}
                File.Delete(Path.Combine(sBin, sFile))
            Next
        End Try
    End Sub

    <Fact>
    Public Sub ARefusedPasswordChangeHidesItsStatusWindow()
        Dim oDB As MUGPDAXMLDB.clsMUGPDAXMLDB = Nothing
        Dim oForm As LandeVo.frmLandeVo = SubmitForm(oDB, "1100111")
        ' The user and a new display status object are set, as for a logged-on officer4.
        For Each oSet As Object() In New Object()() {New Object() {"m_sU_ID", "U1004"}, New Object() {"m_sUserName", "officer4"}, _
                New Object() {"m_oMUGPDADisplayStatus", New MUGPDADisplayStatus.clsMUGPDADisplayStatus()}}
            GetType(LandeVo.frmLandeVo).GetField(CStr(oSet(0)), FLAGS).SetValue(oForm, oSet(1))
        Next
        ' ElviZo's form answered with the old password and a new one (officer4 may not change it)
        Dim oTimer As New Timer With {.Interval = 50}
        AddHandler oTimer.Tick, Sub()
                                    Dim oPassword As ElviZo.frmPassword2 = Application.OpenForms.OfType(Of ElviZo.frmPassword2)().FirstOrDefault()
                                    ' Does nothing until the password dialog is open and visible.
                                    If oPassword Is Nothing OrElse Not oPassword.Visible Then Exit Sub
                                    For Each sBox As String In New String() {"txtOldPassword", "txtNewPassword", "txtConfirmPassword"}
                                        ' The old-password box gets "secret4" and both
                                        ' new-password boxes get "new4".
                                        CType(oPassword.GetType().GetProperty(sBox, FLAGS).GetValue(oPassword, Nothing), TextBox).Text = If(sBox = "txtOldPassword", "secret4", "new4")
                                    Next
                                    CType(oPassword.GetType().GetProperty("btnOK", FLAGS).GetValue(oPassword, Nothing), Button).PerformClick()
                                End Sub
        oTimer.Start()
        ' DoPasswordChange's one argument is False here.
        Dim oArgs() As Object = {False}
        Assert.Equal(1, CInt(Run(oForm, "DoPasswordChange", oArgs)))
        oTimer.Dispose()
        ' The server's refusal reaches m_sLastError.
        Assert.Contains("may not change the password", CStr(GetType(LandeVo.frmLandeVo).GetField("m_sLastError", FLAGS).GetValue(oForm)))
        ' Exactly one window titled "Change Password" remains, hidden rather than closed, so the
        ' test closes it.
        Dim oStatus() As Form = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Text = "Change Password").ToArray()
        Assert.Single(oStatus)
        Assert.False(oStatus(0).Visible)
        oStatus(0).Close()
        oForm.Dispose()
        Directory.Delete(m_sFolder, True)
    End Sub

    ''' <summary>
    ''' Each row gives a message, the test flag and the review expected: "HIT" with bTest True gives
    ''' "Other" while "Hit" without it gives "Needs Review", and "PENDING" empties the review.
    ''' </summary>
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
        ' "old" shows that the call overwrites an existing review, even with "" for PENDING.
        oDB.SetFieldValue("ReviewDescription", "old", oRow)

        ' The call returns 0 and sets ReviewDescription in oRow.
        Assert.Equal(0, CInt(Run(oForm, "HandleInitialReviewSet", oRow, bTest)))
        Assert.Equal(sReview, Value(oDB, "ReviewDescription", oRow))
        oForm.Dispose()
        Directory.Delete(m_sFolder, True)
    End Sub

    ''' <summary>
    ''' Surrounding spaces are ignored (" no_record " counts), but the message must be a listed one
    ''' as a whole: "NO HIT FOUND" does not count.
    ''' </summary>
    <Theory>
    <InlineData(" no_record ", True)>
    <InlineData("No Hit", True)>
    <InlineData("NO HIT FOUND", False)>
    <InlineData("HIT", False)>
    Public Sub NoHitMessagesAreTheListedOnesWhole(ByVal sMessage As String, ByVal bNoHit As Boolean)
        ' No setup is needed, and Using disposes the form.
        Using oForm As New LandeVo.frmLandeVo()
            Assert.Equal(bNoHit, CBool(Run(oForm, "IsResponseNoHitMessage", sMessage)))
        End Using
    End Sub
End Class
