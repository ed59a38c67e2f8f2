Imports System.Reflection
Imports FingerLookup

''' <summary>
''' Drives frmFingerLookup's private search and logon methods by reflection, without showing the
''' form, against the ServerFixture's FPS endpoint.
''' </summary>
Public Class FingerLookupTests
    Implements IClassFixture(Of ServerFixture)

    Private ReadOnly m_oServer As ServerFixture
    Private ReadOnly m_oForm As New frmFingerLookup
    Private Const PRIVATE_MEMBER As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ' The form as DisplayInit leaves it: its FPS connection at the stand-in server.
    Public Sub New(ByVal oServer As ServerFixture)
        m_oServer = oServer
        Dim oComm As New MUGPDACommXML.clsMUGPDACommXML
        oComm.CommURL = oServer.Url("/fps/fps.asmx")
        ' Puts the client straight into the form's private field, so DoSearch and DoLogon reach
        ' the fixture's server; a renamed field makes GetField return Nothing and the test throw.
        GetType(frmFingerLookup).GetField("m_oMUGPDACommXML", PRIVATE_MEMBER).SetValue(m_oForm, oComm)
    End Sub

    Private Function Field(ByVal sName As String) As Object
        Return GetType(frmFingerLookup).GetField(sName, PRIVATE_MEMBER).GetValue(m_oForm)
    End Function

    Private Function CallPrivate(ByVal sName As String, ByVal oArgs() As Object) As Integer
        ' Reflection's Invoke copies ByRef results back into oArgs, which is how the tests read
        ' what DoSearch fills in.
        Return CInt(GetType(frmFingerLookup).GetMethod(sName, PRIVATE_MEMBER).Invoke(m_oForm, oArgs))
    End Function

    <Fact> Public Sub SearchOfAnEnrolledPrintFetchesItsRecord()
        Dim oPrint() As Byte = File.ReadAllBytes(Path.Combine(m_oServer.DataFolder, "fps/records/1/RI.bmp"))
        ' DoSearch fills slots 4 to 7: the field names, the field values, their count and a Long
        ' equal to the size in bytes of the record's front image.
        Dim oArgs() As Object = {oPrint, MUGPDAClass.clsFingers.Fingers.RightIndex, New Byte() {255}, _
                MUGPDAClass.clsFingers.Fingers.Unknown, Nothing, Nothing, 0, 0L, Nothing}
        Assert.Equal(0, CallPrivate("DoSearch", oArgs))
        Assert.Equal(3, oArgs(6))
        Assert.Equal("Name", CType(oArgs(4), String())(0))
        Assert.Equal("DOE JOHN", CType(oArgs(5), String())(0))
        Assert.Equal(New FileInfo(Path.Combine(m_oServer.DataFolder, "fps/records/1/front.jpg")).Length, oArgs(7))
    End Sub

    ' Runs DoLogon, answering each logon dialog with the next password and closing each message box
    ' (its text kept in sMessages). Gives DoLogon's result.
    Private Function Logon(ByVal sMessages As List(Of String), ByVal ParamArray sPasswords() As String) As Integer
        Dim iNext As Integer = 0
        ' A WinForms timer ticks on this thread's message loop, which keeps running while
        ' DoLogon's modal dialogs are open, so the handler can answer them.
        Dim oTimer As New Timer With {.Interval = 50}
        AddHandler oTimer.Tick, _
            Sub()
                For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    If oForm Is m_oForm OrElse Not oForm.Visible Then Continue For
                    If oForm.GetType().Name = "frmLogon" Then
                        CType(oForm.GetType().GetProperty("txtUserName", PRIVATE_MEMBER).GetValue(oForm, Nothing), TextBox).Text = "officer1"
                        ' Math.Min reuses the last password once the list runs out.
                        CType(oForm.GetType().GetProperty("txtPassword", PRIVATE_MEMBER).GetValue(oForm, Nothing), TextBox).Text = sPasswords(Math.Min(iNext, sPasswords.Length - 1))
                        iNext += 1
                        ' With three passwords, dialogs one to three get OK, and a fourth, where
                        ' iNext reaches 4, gets Cancel.
                        oForm.DialogResult = If(iNext > sPasswords.Length, DialogResult.Cancel, DialogResult.OK)
                    ElseIf oForm.GetType().Name = "MessageBoxForm" Then
                        sMessages.Add(CStr(oForm.GetType().GetField("msgbox_text", PRIVATE_MEMBER).GetValue(oForm)))
                        oForm.Close()
                    End If
                Next
            End Sub
        oTimer.Start()
        Logon = CallPrivate("DoLogon", New Object() {})
        oTimer.Dispose()
    End Function

    <Fact> Public Sub ThirdFailedLogonEndsWithLoginFailedAndAnEarlierRightOneLogsOn()
        Dim sMessages As New List(Of String)
        ' Two refused passwords give two message boxes before "secret1" is accepted and kept in
        ' m_sPassword.
        Assert.Equal(0, Logon(sMessages, "bad", "bad", "secret1"))
        Assert.Equal(2, sMessages.Count)
        Assert.Equal("secret1", Field("m_sPassword"))

        sMessages.Clear()
        ' The attempt count survives the first run, so it is reset to give the second run its full
        ' three tries.
        GetType(frmFingerLookup).GetField("m_iLogonAttempts", PRIVATE_MEMBER).SetValue(m_oForm, 0)
        Assert.Equal(1, Logon(sMessages, "bad", "bad", "bad"))
        Assert.Equal(3, sMessages.Count)
        ' The third refusal's message ends the logon with "Login failed." and sets m_bLogonError.
        Assert.EndsWith("Login failed.", sMessages(2))
        Assert.Equal(True, Field("m_bLogonError"))
    End Sub

    <Fact> Public Sub AStartCancelledAtTheUrlPromptSavesNothingSoTheNextOneAsksAgain()
        Dim sFile As String = Path.Combine(Path.GetDirectoryName(GetType(frmFingerLookup).Assembly.Location), "FingerLookupSettings.info")
        ' With no settings file, the start shows its URL prompt.
        File.Delete(sFile)
        ' The second start meets the same prompt and cancel message, showing that the first one
        ' saved nothing.
        For i As Integer = 1 To 2
            ' The URL prompt answered OK on its unchanged text
            Assert.Equal(New String() {"Form: Finger Lookup", "MessageBoxForm: Action cancelled."}, StartProgram(Function() New frmFingerLookup, DialogResult.OK))
        Next
        Assert.False(File.Exists(sFile))
    End Sub

End Class
