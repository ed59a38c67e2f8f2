Imports System.Reflection
Imports MUGPDAIFImportUI

' The MV100 capture dialogs (DradaRo's frmFingerImport, MUGPDAImageImportUIMV100's frmImageImport)
' driven through their own buttons, with the CrossMatch stand-in's generated frame.
Public Class CaptureDialogTests
    Implements IClassFixture(Of ServerFixture), IDisposable

    Private ReadOnly m_oServer As ServerFixture
    ''' <summary>
    ''' Polls every 100 ms for message boxes; it ticks only while messages are pumped, by
    ''' PumpUntil's DoEvents or by a box's own modal loop.
    ''' </summary>
    Private ReadOnly m_oBoxTimer As New Timer With {.Interval = 100}
    ''' <summary>
    ''' Text of the last message box seen; Nothing means none since the last reset, and a set value
    ''' ends PumpUntil's wait early.
    ''' </summary>
    Private m_sMessage As String

    ' Any message box is read into m_sMessage and closed, so that no test waits on one.
    Public Sub New(ByVal oServer As ServerFixture)
        m_oServer = oServer
        AddHandler m_oBoxTimer.Tick, Sub()
                                         For Each oForm As Form In Application.OpenForms
                                             If oForm.GetType().Name = "MessageBoxForm" Then
                                                 ' Recognizes the box by its form type name and reads
                                                 ' its private text field by reflection, so this
                                                 ' depends on the Windows Forms implementation the
                                                 ' tests run on.
                                                 m_sMessage = oForm.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(oForm)
                                                 oForm.Close()
                                                 ' One box per tick; a further box is caught on a
                                                 ' later tick.
                                                 Exit For
                                             End If
                                         Next
                                     End Sub
        m_oBoxTimer.Start()
    End Sub

    ' Closes what the test left open (dialogs, status windows) for the tests that follow.
    Public Sub Dispose() Implements IDisposable.Dispose
        m_oBoxTimer.Dispose()
        Dim oForms(Application.OpenForms.Count - 1) As Form
        ' Copied to an array first, because disposing a form removes it from
        ' Application.OpenForms, which must not change while it is enumerated.
        CType(Application.OpenForms, ICollection).CopyTo(oForms, 0)
        For Each oForm As Form In oForms
            oForm.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Reads a non-public member by name: controls are found as properties, flags such as m_bOK as
    ''' fields; a name that is neither ends in a NullReferenceException.
    ''' </summary>
    Private Shared Function Member(ByVal f As Form, ByVal sName As String) As Object
        Dim oProperty As PropertyInfo = f.GetType().GetProperty(sName, BindingFlags.Instance Or BindingFlags.NonPublic)
        If oProperty IsNot Nothing Then Return oProperty.GetValue(f, Nothing)
        Return f.GetType().GetField(sName, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)
    End Function

    ''' <summary>
    ''' Pumps messages in 10 ms steps for up to 20 s until oDone holds or a message box has been
    ''' read, then fails with the box's text if oDone is still false.
    ''' </summary>
    Private Sub PumpUntil(ByVal oDone As Func(Of Boolean))
        Dim dEnd As Date = Date.Now.AddSeconds(20)
        While Not oDone() AndAlso m_sMessage Is Nothing AndAlso Date.Now < dEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(oDone(), m_sMessage)
    End Sub

    ' Shows the dialog, waits for its start, then Live and Freeze.
    Private Sub Capture(ByVal f As Form)
        Dim btnAction As Button = Member(f, "btnAction"), btnOK As Button = Member(f, "btnOK")
        m_sMessage = Nothing
        f.Show()
        ' Both the started camera and an enabled button are needed before Live can be clicked.
        PumpUntil(Function() Member(f, "m_bCameraInited") AndAlso btnAction.Enabled)
        ' The first click starts live view, seen by the caption turning to Freeze; the second
        ' freezes a frame, after which OK must become enabled.
        btnAction.PerformClick()
        PumpUntil(Function() btnAction.Text = "Freeze")
        btnAction.PerformClick()
        PumpUntil(Function() btnOK.Enabled)
        Assert.Null(m_sMessage)
    End Sub

    ''' <summary>
    ''' A box shown by OK keeps PerformClick from returning until the box timer has read and closed
    ''' it, so m_sMessage is already set when ClickOK returns.
    ''' </summary>
    Private Sub ClickOK(ByVal f As Form)
        m_sMessage = Nothing
        CType(Member(f, "btnOK"), Button).PerformClick()
    End Sub

    Private Shared Function Folder(ByVal f As Form) As String
        ' The dialogs' capture files are read from the folder of the form's assembly.
        Return Path.GetDirectoryName(f.GetType().Assembly.Location)
    End Function

    ' Huffman output starts with the coded file's length (4 bytes, little-endian).
    Private Shared Sub AssertCompressedOf(ByVal sFile As String, ByVal oBytes() As Byte)
        ' The expected bytes are the .cmp file beside the image.
        Assert.Equal(File.ReadAllBytes(sFile & ".cmp"), oBytes)
        ' For example, a 300-byte image makes the returned array start with 2C 01 00 00.
        Assert.Equal(CInt(New FileInfo(sFile).Length), BitConverter.ToInt32(oBytes, 0))
    End Sub

    <Fact> Public Sub FingerDialogReturnsCompressedBmpAndFinger()
        Using f As New DradaRo.frmFingerImport
            f.ReturnImageByteArrayToCaller = True
            f.ImageType = clsIFImportUI.MUGPDAImageType.BMP
            f.Compress = True
            Capture(f)
            ' The test never touches the finger list, yet expects it enabled after capture and RI
            ' as the finger.
            Assert.True(CType(Member(f, "cboFinger"), ComboBox).Enabled)
            ClickOK(f)
            Dim sBmp As String = Path.Combine(Folder(f), "RENSAFENFinger.BMP")
            Assert.Null(m_sMessage)
            Assert.True(Member(f, "m_bOK"))
            Assert.False(f.Visible)
            Assert.Equal("RI", f.Finger)
            ' A BMP starts with the ASCII bytes BM.
            Assert.Equal("BM", Text.Encoding.ASCII.GetString(File.ReadAllBytes(sBmp), 0, 2))
            AssertCompressedOf(sBmp, f.ImageByteArray)
        End Using
    End Sub

    ''' <summary>
    ''' Without ReturnImageByteArrayToCaller the first OK stores the capture on the server; the
    ''' button then reads OK, and only the second click closes the dialog.
    ''' </summary>
    <Fact> Public Sub FingerDialogEnrollsOnSaveAndReportsItOnOK()
        Using f As New DradaRo.frmFingerImport
            f.CommURL = m_oServer.ServiceUrl
            f.Site = "SITE1"
            f.R_ID = "77"
            f.ImageType = clsIFImportUI.MUGPDAImageType.JPEG
            Capture(f)
            ClickOK(f)
            Assert.Null(m_sMessage)
            Assert.Equal("OK", CType(Member(f, "btnOK"), Button).Text)
            Dim sRows() As String = File.ReadAllLines(Path.Combine(m_oServer.DataFolder, "prints.csv"))
            ' The newest row of prints.csv; its first column is the stored file's path relative to
            ' the data folder.
            Dim sRow As String = sRows(sRows.Length - 1)
            Assert.Contains(",77,", sRow)
            Assert.Contains(",RI,JPEG", sRow)
            Assert.Equal(File.ReadAllBytes(Path.Combine(Folder(f), "RENSAFENFinger.JPEG")), File.ReadAllBytes(Path.Combine(m_oServer.DataFolder, sRow.Split(","c)(0))))
            ClickOK(f)
            Assert.True(Member(f, "m_bOK"))
            Assert.False(f.Visible)
        End Using
    End Sub

    <Fact> Public Sub MugshotDialogReturnsCompressedJpeg()
        Using f As New MUGPDAImageImportUIMV100.frmImageImport
            f.ReturnImageByteArrayToCaller = True
            f.ImageType = clsIFImportUI.MUGPDAImageType.JPEG
            f.Compress = True
            Capture(f)
            ClickOK(f)
            Dim sJpeg As String = Path.Combine(Folder(f), "MUGPDAImage.JPEG")
            Assert.Null(m_sMessage)
            Assert.True(Member(f, "m_bOK"))
            ' &HD8FF read little-endian is the bytes FF D8 that open a JPEG.
            Assert.Equal(&HD8FF, BitConverter.ToUInt16(File.ReadAllBytes(sJpeg), 0))
            AssertCompressedOf(sJpeg, f.ImageByteArray)
        End Using
    End Sub

    ' A camera whose first Initialize answers False is started again and captures; one that fails
    ' twice ends the start with the message, leaving Live off.
    <Fact> Public Sub CameraInitializationIsRetriedOnceThenReported()
        Try
            For Each oNew As Func(Of Form) In New Func(Of Form)() {Function() New DradaRo.frmFingerImport, Function() New MUGPDAImageImportUIMV100.frmImageImport}
                Environment.SetEnvironmentVariable("MV100_BUSY", "1")
                Using f As Form = oNew()
                    Capture(f)
                End Using
                Environment.SetEnvironmentVariable("MV100_BUSY", "2")
                Using f As Form = oNew()
                    m_sMessage = Nothing
                    f.Show()
                    ' Waits for the box instead of calling Capture, which would fail on it.
                    PumpUntil(Function() m_sMessage IsNot Nothing)
                    Assert.Contains("Camera Initialization failed", m_sMessage)
                    Assert.False(CType(Member(f, "btnAction"), Button).Enabled)
                End Using
            Next
        Finally
            ' Cleared in Finally so that later tests get a camera that starts at once, even when
            ' an assert here fails.
            Environment.SetEnvironmentVariable("MV100_BUSY", Nothing)
        End Try
    End Sub

    ' A save that the server can't take keeps either dialog open with the error shown.
    <Fact> Public Sub FailedSaveKeepsEitherDialogOpenWithTheMessage()
        ' A port from ServerFixture.FreePort with no server started on it.
        Dim sStopped As String = "http://127.0.0.1:" & ServerFixture.FreePort() & "/MUGRemoteServer/MUGRemoteService.asmx"
        Dim fFinger As New DradaRo.frmFingerImport With {.CommURL = sStopped, .ImageType = clsIFImportUI.MUGPDAImageType.BMP}
        Dim fMugshot As New MUGPDAImageImportUIMV100.frmImageImport With {.CommURL = sStopped, .ImageType = clsIFImportUI.MUGPDAImageType.JPEG}
        For Each f As Form In New Form() {fFinger, fMugshot}
            Capture(f)
            ClickOK(f)
            Assert.NotEmpty(m_sMessage)
            ' The box shows exactly the dialog's m_sLastError.
            Assert.Equal(Member(f, "m_sLastError"), m_sMessage)
            Assert.True(f.Visible)
            Assert.False(Member(f, "m_bOK"))
            ' Disposed here because these forms are not in Using blocks.
            f.Dispose()
        Next
    End Sub
End Class
