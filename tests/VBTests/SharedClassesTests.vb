Imports MUGPDAClass

Public Class SharedClassesTests

    <Fact> Public Sub ConfigDataReadsKeyValueLines()
        Dim sFile As String = Path.GetTempFileName()
        ' Each line is read as a key, a colon and a space, then the value; the value keeps its own
        ' colons, as the URL shows.
        File.WriteAllText(sFile, "Comm URL: http://127.0.0.1/MUGRemoteServer" & vbCrLf & "Fingers: RI,RM" & vbCrLf)
        Dim oConfig As New clsConfigData
        Assert.Equal(0, oConfig.LoadDataFromFileLl(sFile))
        Assert.Equal("http://127.0.0.1/MUGRemoteServer", oConfig.GetValue("Comm URL"))
        ' An absent key gives back the literal text "Key not found!" rather than an empty string
        ' or an error.
        Assert.Equal("Key not found!", oConfig.GetValue("MU URL"))
        File.Delete(sFile)
        ' Loading the same path after it is deleted returns 1 and sets a non-empty error text,
        ' while the earlier values stay irrelevant to the check.
        Assert.Equal(1, oConfig.LoadDataFromFileLl(sFile))
        Assert.NotEqual("", oConfig.GetConfigLastError())
    End Sub

    <Fact> Public Sub FingersNumberTwoLetterCodes()
        Dim oFingers As New clsFingers
        Assert.Equal(clsFingers.Fingers.LeftMiddle, oFingers.GetPrintNumber("LM"))
        ' The enum value for "LM" is 8.
        Assert.Equal(8, CInt(oFingers.GetPrintNumber("LM")))
        ' A code that matches no finger maps to Unknown instead of failing.
        Assert.Equal(clsFingers.Fingers.Unknown, oFingers.GetPrintNumber("XX"))
    End Sub

    <Fact> Public Sub DeviceAnswersThroughCoredll()
        Dim oDevice As New clsDevice
        Dim sName As String = "", sId As String = ""
        ' The stand-in's model text is "Symbol MC75" unless COREDLL_OEMINFO says otherwise.
        Assert.Equal("MC75", oDevice.GetHardware())
        ' GetDeviceName returns 0 and hands back the machine's host name.
        Assert.Equal(0, oDevice.GetDeviceName(sName))
        Assert.Equal(System.Net.Dns.GetHostName(), sName)
        Assert.Equal(0, oDevice.GetDeviceId(sId))
        ' The device id ends in a hyphen followed by the upper-cased machine id.
        Assert.EndsWith("-" & File.ReadAllText("/etc/machine-id").Trim().ToUpper(), sId)
    End Sub

    <Fact> Public Sub WorkingDimensionsLeaveOutEnabledInputPanel()
        Dim oForm As New Form
        Dim oPanel As New Microsoft.WindowsCE.Forms.InputPanel
        Dim lTop, lLeft, lHeight, lWidth As Long
        oForm.ClientSize = New System.Drawing.Size(240, 300)
        ' With the panel disabled, the whole client area is the working area: top 0, left 0,
        ' height 300, width 240.
        oPanel.Enabled = False
        Call New MUGPDADisplayForm.clsMUGPDADisplayForm().GetWorkingDimensions(oForm, lTop, lLeft, lHeight, lWidth, oPanel)
        Assert.Equal(New Long() {0, 0, 300, 240}, New Long() {lTop, lLeft, lHeight, lWidth})
        oPanel.Enabled = True
        Call New MUGPDADisplayForm.clsMUGPDADisplayForm().GetWorkingDimensions(oForm, lTop, lLeft, lHeight, lWidth, oPanel)
        oPanel.Enabled = False
        ' With the panel enabled, the working height is the client height less the panel's height,
        ' so 300 minus Bounds.Height.
        Assert.Equal(300 - oPanel.Bounds.Height, lHeight)
        ' Requiring a positive panel height keeps the previous assertion from passing on an
        ' unchanged 300.
        Assert.True(oPanel.Bounds.Height > 0)
    End Sub

End Class
