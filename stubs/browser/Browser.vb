' Stand-in for the handheld's web browser (IExplore.exe), which LandeVo starts with a URL
' (SORWA: the sex offender registry page of a record). Usage: mono IExplore.exe <url>
' It fetches the page and shows its address, HTTP status and text (tags removed, one line per
' row or paragraph); a new address can be typed and followed with Go.
Imports System.Text.RegularExpressions

''' <summary>
''' Shows the page as plain text, where a real browser draws the HTML: the address, the HTTP status
''' and the tag-stripped body, with no scripts, images or clickable links; another page is reached
''' only by typing its address.
''' </summary>
Public Class Browser
    Inherits Form

    Private ReadOnly txtAddress As New TextBox()
    Private ReadOnly btnGo As New Button()
    Private ReadOnly txtPage As New TextBox()

    Public Shared Sub Main(ByVal args() As String)
        Application.Run(New Browser(String.Join(" ", args)))
    End Sub

    Public Sub New(ByVal sUrl As String)
        Text = "Browser"
        ClientSize = New Drawing.Size(480, 360)
        txtAddress.SetBounds(4, 4, 412, 24)
        txtAddress.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtAddress.Text = sUrl
        btnGo.SetBounds(420, 3, 56, 26)
        btnGo.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        btnGo.Text = "Go"
        txtPage.SetBounds(4, 34, 472, 322)
        txtPage.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        txtPage.Multiline = True
        txtPage.ReadOnly = True
        txtPage.ScrollBars = ScrollBars.Vertical
        Controls.AddRange(New Control() {txtAddress, btnGo, txtPage})
        AcceptButton = btnGo
        AddHandler btnGo.Click, Sub() Navigate(txtAddress.Text)
        AddHandler Shown, Sub() If txtAddress.Text <> "" Then Navigate(txtAddress.Text)
    End Sub

    Private Sub Navigate(ByVal sUrl As String)
        Dim sStatus As String
        Dim sHtml As String = ""
        Try
            Dim oRequest As Net.HttpWebRequest = CType(Net.WebRequest.Create(sUrl), Net.HttpWebRequest)
            Dim oResponse As Net.HttpWebResponse
            Try
                oResponse = CType(oRequest.GetResponse(), Net.HttpWebResponse)
            Catch ex As Net.WebException When ex.Response IsNot Nothing
                oResponse = CType(ex.Response, Net.HttpWebResponse)
            End Try
            sStatus = CInt(oResponse.StatusCode) & " " & oResponse.StatusDescription
            Using oReader As New IO.StreamReader(oResponse.GetResponseStream())
                sHtml = oReader.ReadToEnd()
            End Using
            oResponse.Close()
        Catch ex As Exception
            sStatus = ex.Message
        End Try
        Dim oTitle As Match = Regex.Match(sHtml, "<title>(.*?)</title>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Text = If(oTitle.Success, Net.WebUtility.HtmlDecode(oTitle.Groups(1).Value) & " - Browser", "Browser")
        Dim sBody As String = Regex.Replace(sHtml, "<title>.*?</title>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        sBody = Regex.Replace(sBody, "</t[dh]>", vbTab, RegexOptions.IgnoreCase)
        sBody = Regex.Replace(sBody, "<(br|/tr|/h\d|/p|/div|/li)[^>]*>", vbCrLf, RegexOptions.IgnoreCase)
        sBody = Net.WebUtility.HtmlDecode(Regex.Replace(sBody, "<[^>]*>", ""))
        txtAddress.Text = sUrl
        txtPage.Text = sUrl & vbCrLf & sStatus & vbCrLf & vbCrLf & sBody.Trim()
    End Sub
End Class
