''' <summary>
''' A settings file of "Key: value" lines. LoadDataFromFileLl returns 0 on success, 1 on failure
''' with the reason in GetConfigLastError; GetValue gives "Key not found!" for an absent key.
''' </summary>
Public Class clsConfigData

    Private m_oValues As New Hashtable
    Private m_sLastError As String = ""

    Public Function LoadDataFromFileLl(ByVal sFileName As String) As Integer
        On Error GoTo ErrorHandler
        Dim sLines() As String
        Dim iLoop, iPos As Integer

        sLines = System.IO.File.ReadAllLines(sFileName)
        m_oValues.Clear()
        For iLoop = 0 To sLines.Length - 1
            ' The key ends at the first colon, so a value may hold colons (a URL does).
            iPos = InStr(sLines(iLoop), ":")
            If iPos > 0 Then
                m_oValues(Trim(Left(sLines(iLoop), iPos - 1))) = Trim(Mid(sLines(iLoop), iPos + 1))
            End If
        Next
        Return 0
ErrorHandler:
        m_sLastError = "clsConfigData.LoadDataFromFileLl: " & Err.Number & " - " & Err.Description
        Return 1
    End Function

    Public Function GetValue(ByVal sKey As String) As String
        If m_oValues.ContainsKey(sKey) Then
            Return m_oValues(sKey)
        End If
        Return "Key not found!"
    End Function

    Public Function GetConfigLastError() As String
        Return m_sLastError
    End Function

End Class
