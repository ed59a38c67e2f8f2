' Stand-in for the web server (IIS) that hosted the product's .asmx services: a small ASP.NET host
' for Mono. Usage: mono bin/server/bin/MUGServer.exe <port> <dataFolder>
' It listens on http://127.0.0.1:<port>/ and serves the .asmx files of its site folder (the folder
' above this .exe's bin folder), matching paths without regard to case and collapsing doubled
' slashes, as the real server did. The services keep their data as plain files in dataFolder.
Imports System.Net
Imports System.Web
Imports System.Web.Hosting

Public Class Host
    Inherits MarshalByRefObject

    Private m_oListener As HttpListener
    Private m_sSiteDir As String

    Public Shared Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("Usage: mono MUGServer.exe <port> <dataFolder>")
            Return 1
        End If
        Dim sSiteDir As String = Path.GetDirectoryName(Path.GetDirectoryName(Path.GetFullPath(GetType(Host).Assembly.Location)))
        Dim oHost As Host = CType(ApplicationHost.CreateApplicationHost(GetType(Host), "/", sSiteDir), Host)
        oHost.Start(CInt(args(0)), Path.GetFullPath(args(1)), sSiteDir)
        Console.WriteLine("Listening on http://127.0.0.1:" & args(0) & "/ with data in " & Path.GetFullPath(args(1)))
        System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
        Return 0
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    ' Runs in the ASP.NET application domain.
    Public Sub Start(ByVal iPort As Integer, ByVal sDataDir As String, ByVal sSiteDir As String)
        ServerData.Folder = sDataDir
        m_sSiteDir = sSiteDir
        m_oListener = New HttpListener()
        ' Only the loopback address is listened on, so unlike an IIS site bound to other
        ' addresses, no other machine can reach these services.
        m_oListener.Prefixes.Add("http://127.0.0.1:" & iPort & "/")
        m_oListener.Start()
        m_oListener.BeginGetContext(AddressOf OnContext, Nothing)
    End Sub

    Private Sub OnContext(ByVal ar As IAsyncResult)
        Dim oContext As HttpListenerContext = m_oListener.EndGetContext(ar)
        m_oListener.BeginGetContext(AddressOf OnContext, Nothing)
        Try
            HttpRuntime.ProcessRequest(New ListenerWorkerRequest(oContext, MapPath(oContext.Request.Url.AbsolutePath)))
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
            oContext.Response.StatusCode = 500
            oContext.Response.Close()
        End Try
    End Sub

    ' Collapses doubled slashes and gives each part of the path the case it has in the site folder.
    Private Function MapPath(ByVal sPath As String) As String
        Dim sDir As String = m_sSiteDir
        Dim sResult As String = ""
        For Each sPart As String In Uri.UnescapeDataString(sPath).Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim sFound As String = sPart
            If Directory.Exists(sDir) Then
                For Each sEntry As String In Directory.GetFileSystemEntries(sDir)
                    If String.Compare(Path.GetFileName(sEntry), sPart, True) = 0 Then sFound = Path.GetFileName(sEntry) : Exit For
                Next
            End If
            sDir = Path.Combine(sDir, sFound)
            sResult &= "/" & sFound
        Next
        If sResult = "" Then sResult = "/"
        Return sResult
    End Function
End Class

' Hands one HttpListener request to ASP.NET and sends back what ASP.NET writes.
Public Class ListenerWorkerRequest
    Inherits SimpleWorkerRequest

    Private m_oContext As HttpListenerContext
    Private m_sPath As String
    Private m_oBody() As Byte
    Private m_oOut As New MemoryStream()

    Public Sub New(ByVal oContext As HttpListenerContext, ByVal sPath As String)
        MyBase.New(sPath.TrimStart("/"c), oContext.Request.Url.Query.TrimStart("?"c), TextWriter.Null)
        m_oContext = oContext
        m_sPath = sPath
        Dim oBody As New MemoryStream()
        If oContext.Request.HasEntityBody Then oContext.Request.InputStream.CopyTo(oBody)
        m_oBody = oBody.ToArray()
    End Sub

    Public Overrides Function GetUriPath() As String
        Return m_sPath
    End Function
    Public Overrides Function GetFilePath() As String
        Return m_sPath
    End Function
    Public Overrides Function GetRawUrl() As String
        Return m_sPath & m_oContext.Request.Url.Query
    End Function
    ''' <summary>
    ''' Always empty, so a path such as /Service.asmx/Method keeps its tail in the file path rather
    ''' than in path info, unlike IIS, which splits off what follows the .asmx.
    ''' </summary>
    Public Overrides Function GetPathInfo() As String
        Return ""
    End Function
    Public Overrides Function GetHttpVerbName() As String
        Return m_oContext.Request.HttpMethod
    End Function
    Public Overrides Function GetLocalPort() As Integer
        Return m_oContext.Request.LocalEndPoint.Port
    End Function
    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return m_oBody
    End Function
    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return True
    End Function
    Public Overrides Function GetPreloadedEntityBodyLength() As Integer
        Return m_oBody.Length
    End Function
    Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
        Return m_oContext.Request.Headers(GetKnownRequestHeaderName(index))
    End Function
    Public Overrides Function GetUnknownRequestHeader(ByVal name As String) As String
        Return m_oContext.Request.Headers(name)
    End Function
    Public Overrides Function GetUnknownRequestHeaders() As String()()
        Dim oList As New List(Of String())
        For Each sName As String In m_oContext.Request.Headers.AllKeys
            If GetKnownRequestHeaderIndex(sName) < 0 Then oList.Add(New String() {sName, m_oContext.Request.Headers(sName)})
        Next
        Return oList.ToArray()
    End Function
    Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        m_oContext.Response.StatusCode = statusCode
        m_oContext.Response.StatusDescription = statusDescription
    End Sub
    Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value)
    End Sub
    Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
        Select Case name.ToLowerInvariant()
            Case "content-length", "transfer-encoding", "connection", "keep-alive"
                ' The listener sets these from the buffered body.
            Case "content-type"
                m_oContext.Response.ContentType = value
            Case Else
                m_oContext.Response.Headers.Add(name, value)
        End Select
    End Sub
    Public Overrides Sub SendResponseFromMemory(ByVal data() As Byte, ByVal length As Integer)
        m_oOut.Write(data, 0, length)
    End Sub
    ''' <summary>
    ''' Flushes are ignored: the whole response is held in m_oOut and sent with its length at
    ''' EndOfRequest, so nothing reaches the client before the request ends, unlike IIS, which can
    ''' send flushed output early.
    ''' </summary>
    Public Overrides Sub FlushResponse(ByVal finalFlush As Boolean)
    End Sub
    Public Overrides Sub EndOfRequest()
        m_oContext.Response.ContentLength64 = m_oOut.Length
        m_oContext.Response.OutputStream.Write(m_oOut.ToArray(), 0, CInt(m_oOut.Length))
        m_oContext.Response.Close()
    End Sub
End Class
