''' <summary>
''' Client of the MU update service at URL. CheckForUpdates downloads the application's update
''' files that differ from (or are missing in) the folder sPath into its subfolder MUUpdate and
''' counts them. PrepForUpdate, when MUUpdate holds files, writes the update step MUUpdate.sh beside
''' the executable and names it: the caller starts it and exits; the step waits for the caller's
''' process to end, moves the files into the folder and starts the executable again.
''' 0 means success, 1 means failure, with the reason in LastError.
''' </summary>
Public Class clsMUGPDAWebMU

    Private m_sLastError As String = ""
    Public URL As String = ""

    Public Function LastError() As String
        Return m_sLastError
    End Function

    ' sPath ends with a path separator (the callers' executable folder).
    Public Function CheckForUpdates(ByVal sPath As String, ByVal sDeviceId As String, ByVal sAppName As String, ByRef iFilesReceived As Integer) As Integer
        On Error GoTo ErrorHandler
        Dim oService As New MU
        Dim sUpdatePath As String = sPath & "MUUpdate\"
        Dim sLine, sName As String

        CheckForUpdates = 1
        iFilesReceived = 0
        oService.Url = URL
        If Directory.Exists(sUpdatePath) Then Directory.Delete(sUpdatePath, True)
        For Each sLine In oService.GetFileList(sDeviceId, sAppName)
            sName = sLine.Substring(33)
            If Not File.Exists(sPath & sName) OrElse Hash(File.ReadAllBytes(sPath & sName)) <> sLine.Substring(0, 32) Then
                Directory.CreateDirectory(sUpdatePath)
                File.WriteAllBytes(sUpdatePath & sName, oService.GetFile(sAppName, sName))
                iFilesReceived += 1
            End If
        Next
        CheckForUpdates = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.GetType.ToString() & ".CheckForUpdates): " & _
                Err.Number & " - " & Err.Description
    End Function

    Public Function PrepForUpdate(ByVal sExecutable As String, ByRef bStartUpdate As Boolean, ByRef sNewExecutable As String) As Integer
        On Error GoTo ErrorHandler
        Dim sDir As String = Path.GetDirectoryName(sExecutable)
        Dim sUpdatePath As String = Path.Combine(sDir, "MUUpdate")

        PrepForUpdate = 1
        bStartUpdate = False
        sNewExecutable = ""
        If Directory.Exists(sUpdatePath) AndAlso Directory.GetFiles(sUpdatePath).Length > 0 Then
            sNewExecutable = Path.Combine(sDir, "MUUpdate.sh")
            File.WriteAllText(sNewExecutable, "#!/bin/sh" & vbLf & _
                    "# Update step written by clsMUGPDAWebMU.PrepForUpdate." & vbLf & _
                    "while kill -0 " & Process.GetCurrentProcess().Id & " 2>/dev/null; do sleep 0.2; done" & vbLf & _
                    "cp -f " & Quote(sUpdatePath) & "/* " & Quote(sDir) & "/ && rm -rf " & Quote(sUpdatePath) & vbLf & _
                    "exec mono " & Quote(sExecutable) & vbLf)
            Process.Start("chmod", "+x """ & sNewExecutable & """").WaitForExit()
            bStartUpdate = True
        End If
        PrepForUpdate = 0
        Exit Function
ErrorHandler:
        m_sLastError = "Error (" & Me.GetType.ToString() & ".PrepForUpdate): " & _
                Err.Number & " - " & Err.Description
    End Function

    Private Shared Function Hash(ByVal oBytes() As Byte) As String
        Return BitConverter.ToString(System.Security.Cryptography.MD5.Create().ComputeHash(oBytes)).Replace("-", "")
    End Function

    Private Shared Function Quote(ByVal s As String) As String
        Return "'" & s.Replace("'", "'\''") & "'"
    End Function

End Class
