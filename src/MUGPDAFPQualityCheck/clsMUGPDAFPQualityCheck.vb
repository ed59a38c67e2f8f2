Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Wraps the native FC2 quality engine: 0 means success, 1 means failure, with the reason in LastError.
''' </summary>
Public Class clsMUGPDAFPQualityCheck

    ''' <summary>
    ''' The message of the most recent failure. Only a failure writes it, so after a success it may
    ''' still describe an earlier call.
    ''' </summary>
    Private m_sLastError As String

    ''' <summary>
    ''' The path must include the extension; the native side receives it as a writable string buffer.
    ''' </summary>
    Private Declare Function fnQualityCheckFC2 Lib "FC2QualityCheck.dll" (ByVal sbBmpFileName As StringBuilder, _
                                                                          ByRef iQuality As Integer, _
                                                                          ByRef iMinutiae As Integer, _
                                                                          ByRef iCores As Integer, _
                                                                          ByRef iDeltas As Integer) As Integer

    Public Sub New()
        m_sLastError = ""
    End Sub

    Public Function LastError() As String
        Return m_sLastError
    End Function

    ''' <summary>
    ''' The four counts reach the caller only through the native call's ByRef parameters. This
    ''' method never sets them itself.
    ''' </summary>
    Public Function QualityCheckFC2(ByVal sBmpFileName As String, _
                                    ByRef iQuality As Integer, _
                                    ByRef iMinutiae As Integer, _
                                    ByRef iCores As Integer, _
                                    ByRef iDeltas As Integer) As Integer


        On Error GoTo ErrorHandler

        ' The path is copied into a StringBuilder because the declared native parameter takes one.
        Dim sbBmpFileName As New StringBuilder(sBmpFileName)
        Dim iReturn As Integer = 0
        Dim iErrorReturn As Integer = 1

        iReturn = fnQualityCheckFC2(sbBmpFileName, iQuality, iMinutiae, iCores, iDeltas)

        If iReturn <> 0 Then
            m_sLastError = "MUGPDAFPQualityCheck.QualityCheckFC2" & _
                                " -  fnQualityCheckFC2 returned an error (Error Code - " & iReturn.ToString & ") for " & sBmpFileName & "."
            Return iErrorReturn
        End If

        Return 0        ' success

ErrorHandler:

        ' Reached when the call itself raises, e.g. when the DLL cannot be loaded. The VB
        ' last-DLL-error and the marshalled Win32 error are appended on separate lines.
        m_sLastError = "MUGPDAFPQualityCheck.QualityCheckFC2: " & Err.Number & " - " & Err.Description & vbCrLf _
                            & Err.LastDllError & vbCrLf _
                            & Marshal.GetLastWin32Error()
        Return iErrorReturn

    End Function

End Class
