Imports MUGPDAIFImportUI

' clsMUGPDAImageConvert.ConvertImage through the native ImageConvert stand-in.
Public Class ImageConvertTests

    ' A 40x30 BMP at <base>.bmp (ConvertImage asks for ".BMP": one file on the device); returns <base>.
    Private Function MakeBmp() As String
        ' A new GUID per call keeps tests from sharing files in the temp folder.
        Dim sBase As String = Path.Combine(Path.GetTempPath(), "ic" & Guid.NewGuid().ToString("N"))
        Using oBmp As New System.Drawing.Bitmap(40, 30)
            For x As Integer = 0 To 39
                ' Colours one pixel per column along a diagonal that wraps at row 30, so the image
                ' is not uniform.
                oBmp.SetPixel(x, x Mod 30, System.Drawing.Color.FromArgb(x * 6, 255 - x * 6, 90))
            Next
            oBmp.Save(sBase & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
        End Using
        Return sBase
    End Function

    <Fact> Public Sub BmpToJpegDecodesToTheSourceSize()
        Dim sBase As String = MakeBmp()
        Dim oIC As New MUGPDAImageConvert.clsMUGPDAImageConvert
        ' The JPEG is written next to the source as <base>.JPEG and keeps the 40x30 size.
        Assert.Equal(0, oIC.ConvertImage(sBase, clsIFImportUI.MUGPDAImageType.BMP, clsIFImportUI.MUGPDAImageType.JPEG))
        Using oJpeg As System.Drawing.Image = System.Drawing.Image.FromFile(sBase & ".JPEG")
            Assert.Equal(New System.Drawing.Size(40, 30), oJpeg.Size)
        End Using
    End Sub

    <Fact> Public Sub BmpToWsqWritesTheWsqFile()
        Dim sBase As String = MakeBmp()
        Dim oIC As New MUGPDAImageConvert.clsMUGPDAImageConvert
        Assert.Equal(0, oIC.ConvertImage(sBase, clsIFImportUI.MUGPDAImageType.BMP, clsIFImportUI.MUGPDAImageType.WSQ, 0, 0, 0, 500, 0.75))
        ' The WSQ output appears as <base>.WSQ and holds at least 40*30 = 1200 bytes.
        Assert.True(New FileInfo(sBase & ".WSQ").Length >= 40 * 30)
    End Sub

    <Fact> Public Sub SameTypeNeedsNoConversion()
        Dim oIC As New MUGPDAImageConvert.clsMUGPDAImageConvert
        ' The same source and destination type returns 0 even though the named file does not
        ' exist.
        Assert.Equal(0, oIC.ConvertImage(Path.Combine(Path.GetTempPath(), "absent"), clsIFImportUI.MUGPDAImageType.BMP, clsIFImportUI.MUGPDAImageType.BMP))
    End Sub

    <Theory>
    <InlineData(clsIFImportUI.MUGPDAImageType.JPEG, clsIFImportUI.MUGPDAImageType.BMP, "unhandled source ImageType: JPEG")>
    <InlineData(clsIFImportUI.MUGPDAImageType.BMP, clsIFImportUI.MUGPDAImageType.GIF, "unhandled destination ImageType: ")>
    Public Sub UnhandledConversionFails(ByVal eSource As clsIFImportUI.MUGPDAImageType, ByVal eDestination As clsIFImportUI.MUGPDAImageType, ByVal sReason As String)
        Dim oIC As New MUGPDAImageConvert.clsMUGPDAImageConvert
        ' MakeBmp supplies a real file, so the failure comes from the type pair alone.
        Assert.Equal(1, oIC.ConvertImage(MakeBmp(), eSource, eDestination))
        Assert.Equal("Invalid ImageType conversion request: " & sReason, oIC.LastError())
    End Sub

    <Fact> Public Sub MissingSourceFails()
        Dim oIC As New MUGPDAImageConvert.clsMUGPDAImageConvert
        Assert.Equal(1, oIC.ConvertImage(Path.Combine(Path.GetTempPath(), "absent" & Guid.NewGuid().ToString("N")), clsIFImportUI.MUGPDAImageType.BMP, clsIFImportUI.MUGPDAImageType.JPEG))
        ' A missing source fails in the BMP-to-JPEG step, whose error text LastError carries.
        Assert.Contains("fnConvertBmpToJpeg returned an unspecified error", oIC.LastError())
    End Sub

End Class
