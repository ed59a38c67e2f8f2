Imports System.Reflection
Imports ElviZo

''' <summary>
''' One ServerFixture is shared across these tests, so users.csv changes made by one test are seen
''' by the next.
''' </summary>
Public Class ElviZoTests
    Implements IClassFixture(Of ServerFixture)

    Private ReadOnly m_oServer As ServerFixture

    Public Sub New(ByVal oServer As ServerFixture)
        m_oServer = oServer
    End Sub

    ' Runs oShow, which shows a T modally, and runs the steps one by one on the T while it is open.
    ' A message box shown meanwhile is closed and its text kept in sMessages. Returns True if the T
    ' was still open after the last step (it is then closed).
    Private Function Drive(Of T As Form)(ByVal oShow As Action, ByVal sMessages As List(Of String), ByVal ParamArray oSteps() As Action(Of T)) As Boolean
        ' iStep is the next step to run; bBusy stops a tick from starting a step while the
        ' previous one is still running; bOpen is set only when the steps ran out with the form
        ' still open.
        Dim iStep As Integer = 0, bBusy As Boolean = False, bOpen As Boolean = False
        Dim oTimer As New Timer With {.Interval = 50}, oBoxTimer As New Timer With {.Interval = 50}
        ' Two timers, as a timer does not tick again while its own Tick shows a message box.
        AddHandler oBoxTimer.Tick, Sub()
                                       ' Any open form that is not a T is taken for a message box;
                                       ' the list is copied first because closing changes
                                       ' Application.OpenForms.
                                       For Each oBox As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is T).ToArray()
                                           sMessages.Add(CStr(oBox.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oBox)))
                                           oBox.Close()
                                       Next
                                   End Sub
        AddHandler oTimer.Tick, Sub()
                                    ' Looked up on each tick, as the form is shown only by oShow,
                                    ' after the timers start.
                                    Dim oForm As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                    If bBusy OrElse oForm Is Nothing OrElse Not oForm.Visible Then Exit Sub
                                    ' frmPassword's Load pumps messages (DoEvents) before it fills the form: wait until Load has returned.
                                    If New Diagnostics.StackTrace().GetFrames().Any(Function(x) x.GetMethod().Name = "OnLoad") Then Exit Sub
                                    bBusy = True
                                    ' Both statements after Else belong to it: once the steps are
                                    ' used up, one more tick marks the form open and closes it.
                                    ' With one step, tick 1 runs it and tick 2 closes the form, so
                                    ' Drive returns True unless the step closed the form itself.
                                    If iStep < oSteps.Length Then oSteps(iStep).Invoke(oForm) Else bOpen = True : oForm.Close()
                                    iStep += 1
                                    bBusy = False
                                End Sub
        oTimer.Start() : oBoxTimer.Start()
        ' Blocks until the form closes; both timers tick in its modal loop.
        oShow.Invoke()
        oTimer.Dispose() : oBoxTimer.Dispose()
        Return bOpen
    End Function

    ' A control of a form, by its (Friend) name.
    Private Shared Function Ctl(ByVal oForm As Form, ByVal sName As String) As Control
        Return CType(oForm.GetType().GetProperty(sName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oForm, Nothing), Control)
    End Function

    Private Function NewForm(ByVal sUser As String) As frmPassword
        NewForm = New frmPassword
        NewForm.CommURL = m_oServer.ServiceUrl
        NewForm.Site = "SITE1"
        NewForm.UserName = sUser
    End Function

    Private Sub TypeAndOK(ByVal oForm As frmPassword, ByVal sOld As String, ByVal sNew As String, ByVal sConfirm As String)
        Ctl(oForm, "txtOldPassword").Text = sOld
        Ctl(oForm, "txtNewPassword").Text = sNew
        Ctl(oForm, "txtConfirmPassword").Text = sConfirm
        CType(Ctl(oForm, "btnOK"), Button).PerformClick()
    End Sub

    Private Function ServerFile(ByVal sName As String) As String
        Return File.ReadAllText(Path.Combine(m_oServer.DataFolder, sName))
    End Function

    <Fact> Public Sub RightOldPasswordChangesItLogsAndCloses()
        Dim oForm As frmPassword = NewForm("officer2"), sMessages As New List(Of String)
        ' False from Drive means the form closed itself after the one step, that is, the change
        ' was accepted.
        Assert.False(Drive(Of frmPassword)(AddressOf oForm.Display, sMessages, Sub(f) TypeAndOK(f, "secret2", "changed2", "changed2")))
        Assert.Empty(sMessages)
        Assert.Contains("officer2,changed2,SITE1", ServerFile("users.csv"))
        Assert.Contains(",SITE1,officer2,PasswordChange", ServerFile("actionlog.csv"))
    End Sub

    <Fact> Public Sub AfterThreeFailuresOKDoesNothing()
        Dim oForm As frmPassword = NewForm("officer1"), sMessages As New List(Of String)
        Dim sOldLeft As String = Nothing
        ' Four boxes follow: no new password, a wrong old one, mismatched new ones, and the second
        ' wrong old one; the last step, all correct, shows nothing and changes nothing, and the
        ' form stays open.
        Assert.True(Drive(Of frmPassword)(AddressOf oForm.Display, sMessages,
                          Sub(f) TypeAndOK(f, "secret1", "", ""),
                          Sub(f) TypeAndOK(f, "wrong", "n1", "n1"),
                          Sub(f) sOldLeft = Ctl(f, "txtOldPassword").Text,
                          Sub(f) TypeAndOK(f, "secret1", "n1", "n2"),
                          Sub(f) TypeAndOK(f, "wrong", "n1", "n1"),
                          Sub(f) TypeAndOK(f, "secret1", "n1", "n1")))
        Assert.Equal(4, sMessages.Count)
        Assert.StartsWith("You must enter", sMessages(0))
        Assert.Equal("Please verify Username and Old Password", sMessages(1))
        ' Read after the wrong old password: the form has cleared that box.
        Assert.Equal("", sOldLeft)
        Assert.StartsWith("The new passwords do not match", sMessages(2))
        ' The final correct attempt left the stored password unchanged.
        Assert.Contains("officer1,secret1,", ServerFile("users.csv"))
    End Sub

    ' Neither a stopped server nor one that answers the procedure with a failure counts as a wrong
    ' password.
    <Fact> Public Sub AStoppedServerShowsItsErrorAndCountsNoFailure()
        Dim oForm As frmPassword = NewForm("officer1"), sMessages As New List(Of String)
        Dim sUsers As String = Path.Combine(m_oServer.DataFolder, "users.csv"), sKept As String = File.ReadAllText(sUsers)
        oForm.CommURL = "http://127.0.0.1:" & ServerFixture.FreePort() & "/MUGRemoteServer/MUGRemoteService.asmx"
        ' Three attempts against the stopped server (boxes 0 to 2), then the live server with
        ' users.csv swapped for one holding only UserName and Password columns (box 3, a server
        ' failure), then the file restored and a wrong old password (box 4).
        Assert.True(Drive(Of frmPassword)(AddressOf oForm.Display, sMessages,
                          Sub(f) TypeAndOK(f, "secret1", "n1", "n1"), Sub(f) TypeAndOK(f, "secret1", "n1", "n1"),
                          Sub(f) TypeAndOK(f, "secret1", "n1", "n1"), Sub(f) f.CommURL = m_oServer.ServiceUrl,
                          Sub(f) File.WriteAllText(sUsers, "UserName,Password" & vbLf & "officer1,secret1" & vbLf),
                          Sub(f) TypeAndOK(f, "secret1", "n1", "n1"), Sub(f) File.WriteAllText(sUsers, sKept),
                          Sub(f) TypeAndOK(f, "wrong", "n1", "n1")))
        Assert.Equal(5, sMessages.Count)
        Assert.All(sMessages.Take(3), Sub(s) Assert.StartsWith("frmPassword.VerifyUser: ", s))
        Assert.Contains("ConnectFailure", sMessages(0))
        Assert.StartsWith("clsMUGPDACommXML.ExecuteProcedure: Server Error Msg: ", sMessages(3))
        ' The wrong-password box still appears after four failed attempts, so none of those was
        ' counted as a wrong password.
        Assert.Equal("Please verify Username and Old Password", sMessages(4))
    End Sub

    <Fact> Public Sub Display2ReturnsTypedPasswordsOnOKOnly()
        ' Display2 shows frmPassword2 and hands the typed passwords back through sOld and sNew.
        Dim oUI As New clsElviZo, sOld As String = "", sNew As String = "", bOK As Boolean = True
        Drive(Of frmPassword2)(Sub() bOK = oUI.Display2("officer1", sOld, sNew), New List(Of String),
                               Sub(f) Ctl(f, "txtOldPassword").Text = "old", Sub(f) Ctl(f, "txtNewPassword").Text = "new",
                               Sub(f) Ctl(f, "txtConfirmPassword").Text = "new", Sub(f) CType(Ctl(f, "btnOK"), Button).PerformClick())
        Assert.Equal("True old new", bOK & " " & sOld & " " & sNew)
        Drive(Of frmPassword2)(Sub() bOK = oUI.Display2("officer1", sOld, sNew), New List(Of String),
                               Sub(f) Ctl(f, "txtNewPassword").Text = "x", Sub(f) CType(Ctl(f, "btnCancel"), Button).PerformClick())
        ' Cancel gives False and leaves sOld and sNew as the previous run set them, not the x
        ' typed this time.
        Assert.Equal("False old new", bOK & " " & sOld & " " & sNew)
    End Sub
End Class
