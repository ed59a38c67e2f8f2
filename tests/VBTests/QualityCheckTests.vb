' clsMUGPDAFPQualityCheck.QualityCheckFC2 through the native FC2 quality engine stand-in.
Public Class QualityCheckTests

    <Fact> Public Sub RingPrintGivesQualityAndOneCore()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "qc" & Guid.NewGuid().ToString("N") & ".bmp")
        Using oBmp As New System.Drawing.Bitmap(240, 240, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(oBmp), oPen As New System.Drawing.Pen(System.Drawing.Color.Black, 5)
                g.Clear(System.Drawing.Color.White)
                ' The radii run 5, 15, …, 105, so eleven rings share the centre (120, 120), and
                ' the largest spans pixels 15 to 225 inside the 240-pixel image; rings around one
                ' centre are why the test expects exactly one core and no delta.
                For r As Integer = 5 To 110 Step 10
                    g.DrawEllipse(oPen, 120 - r, 120 - r, 2 * r, 2 * r)
                Next
            End Using
            oBmp.Save(sFile, System.Drawing.Imaging.ImageFormat.Bmp)
        End Using
        Dim oQC As New MUGPDAFPQualityCheck.clsMUGPDAFPQualityCheck
        Dim iQuality, iMinutiae, iCores, iDeltas As Integer
        ' A return of 0 means success, and the four counts come back through the ByRef arguments.
        Assert.Equal(0, oQC.QualityCheckFC2(sFile, iQuality, iMinutiae, iCores, iDeltas))
        Assert.InRange(iQuality, 20, 100)
        Assert.Equal(1, iCores)
        Assert.Equal(0, iDeltas)
        ' After a successful check LastError is the empty string.
        Assert.Equal("", oQC.LastError())
    End Sub

    <Theory>
    <InlineData(False, "Error Code - 1")>
    <InlineData(True, "Error Code - 2")>
    Public Sub MissingOrNonBmpFileFailsWithLastError(ByVal bTextFile As Boolean, ByVal sError As String)
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "qc" & Guid.NewGuid().ToString("N") & ".bmp")
        ' With bTextFile False no file is written, so the path does not exist and code 1 is
        ' expected; otherwise the file carries a .bmp name but text content, which gives code 2.
        If bTextFile Then File.WriteAllText(sFile, "not a bitmap")
        Dim oQC As New MUGPDAFPQualityCheck.clsMUGPDAFPQualityCheck
        Dim iQuality, iMinutiae, iCores, iDeltas As Integer
        ' Both failures return 1 and leave their code in LastError.
        Assert.Equal(1, oQC.QualityCheckFC2(sFile, iQuality, iMinutiae, iCores, iDeltas))
        Assert.Contains(sError, oQC.LastError())
    End Sub

End Class
