''' <summary>
''' Client of the FIO file service at URL: whether a file of the server exists, and its bytes.
''' bMapPath True names the file relative to the service's own file folder (the callers' server
''' settings files); False names a full path on the server. 0 means success, 1 means failure, with
''' the reason in LastError.
''' </summary>
Public Class clsMUGPDAWebFIO

    Private m_sLastError As String = ""
    Public URL As String = ""

    Public Function LastError() As String
        Return m_sLastError
    End Function

    Public Function FileExists(ByVal bMapPath As Boolean, ByVal sFileName As String, ByRef bExists As Boolean) As Integer
        On Error GoTo ErrorHandler
        Dim oService As New FIO

        FileExists = 1
        oService.Url = URL
        bExists = oService.FileExists(bMapPath, sFileName)
        FileExists = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.GetType.ToString() & ".FileExists - " & sFileName & "): " & _
                Err.Number & " - " & Err.Description
    End Function

    Public Function ReadFile(ByVal bMapPath As Boolean, ByVal sFileName As String, ByRef oFileContents() As Byte) As Integer
        On Error GoTo ErrorHandler
        Dim oService As New FIO

        ReadFile = 1
        oService.Url = URL
        oFileContents = oService.ReadFile(bMapPath, sFileName)
        ReadFile = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.GetType.ToString() & ".ReadFile - " & sFileName & "): " & _
                Err.Number & " - " & Err.Description
    End Function

End Class
