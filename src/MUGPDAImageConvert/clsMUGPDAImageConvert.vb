' Converts an image file by adding a type-based extension to one base name to form source and
' destination paths, then handing both paths to native routines in ImageConvert.dll. ConvertImage
' checks the pair of types and supports only BMP to JPEG and BMP to WSQ, passing each to a public
' wrapper that marshals the names as StringBuilders and calls the DLL. Every conversion method
' returns 0 on success and 1 on failure, and on failure it writes a message into one shared
' last-error field that LastError exposes. Nothing clears that field after a success, so read it
' only after a nonzero return.
Imports MUGPDAIFImportUI
Imports System.Runtime.InteropServices
Imports System.Text

Public Class clsMUGPDAImageConvert

    ''' <summary>
    ''' This is the constructor's value until the first failure. After that it keeps the latest
    ''' failure message, even through later successful calls.
    ''' </summary>
    Private m_sLastError As String
    
    ''' <summary>
    ''' A nonzero return means the conversion failed. The wrapper puts that code into the error
    ''' message.
    ''' </summary>
    Private Declare Function fnConvertBmpToJpeg Lib "ImageConvert.dll" (ByVal sbBmpFileName As StringBuilder, _
                                                                        ByVal sbJpegFileName As StringBuilder) As Integer

    ''' <summary>
    ''' ConvertBMPtoWSQ always passes 8 for iDepth. dBitrate goes by reference, but the wrapper
    ''' passes its own by-value parameter, so a value the DLL writes back stays inside the wrapper.
    ''' </summary>
    Private Declare Function fnConvertBmpToWsq Lib "ImageConvert.dll" (ByVal sbBmpFileName As StringBuilder, _
                                                                       ByVal sbWsqFileName As StringBuilder, _
                                                                       ByVal iWidth As Integer, _
                                                                       ByVal iHeight As Integer, _
                                                                       ByVal iDepth As Integer, _
                                                                       ByVal iPpi As Integer, _
                                                                       ByRef dBitrate As Double) As Integer


    Public Sub New()
        m_sLastError = ""
    End Sub

    Public Function LastError() As String
        Return m_sLastError
    End Function

    ''' <summary>
    ''' The result is the text that follows "." in the built path. For example, base "scan1" with
    ''' BMP gives "scan1.BMP".
    ''' </summary>
    Public Function GetImageTypeFileExtension(ByVal eImageType As clsIFImportUI.MUGPDAImageType) As String
        Select Case eImageType
            Case clsIFImportUI.MUGPDAImageType.BMP
                Return "BMP"
            Case clsIFImportUI.MUGPDAImageType.JPEG
                Return "JPEG"
            Case clsIFImportUI.MUGPDAImageType.WSQ
                Return "WSQ"
        End Select
        ' Types other than BMP, JPEG and WSQ return Nothing, which concatenates as an empty string, so
        ' the built file name ends with ".".
        Return Nothing
    End Function

    Public Function ConvertImage(ByVal sFileName As String, _
                                 ByVal eSourceImageType As clsIFImportUI.MUGPDAImageType, _
                                 ByVal eDestinationImageType As clsIFImportUI.MUGPDAImageType, _
                                 Optional ByVal iWidth As Integer = 0, _
                                 Optional ByVal iHeight As Integer = 0, _
                                 Optional ByVal iDepth As Integer = 0, _
                                 Optional ByVal iPpi As Integer = 0, _
                                 Optional ByRef dBitrate As Double = 0.0) As Integer


        ' Exceptions, including a missing DLL or entry point, land at ErrorHandler and become return code 1.
        On Error GoTo ErrorHandler


        Dim iReturn As Integer = 1          ' error
        Dim sSourceFullFileName As String
        Dim sDestinationFullFileName As String
        Dim iFncReturn As Integer

        ' For example, base "scan1" going from BMP to JPEG gives a source of "scan1.BMP" and a
        ' destination of "scan1.JPEG".
        sSourceFullFileName = sFileName & "." & GetImageTypeFileExtension(eSourceImageType)
        sDestinationFullFileName = sFileName & "." & GetImageTypeFileExtension(eDestinationImageType)

        ' Source and destination names are the same only when both types map to the same
        ' extension, for example BMP to BMP. In that case no file or DLL is touched.
        If sSourceFullFileName = sDestinationFullFileName Then
            Return 0            ' success - no conversion necessary
        End If

        Select Case eSourceImageType
            Case clsIFImportUI.MUGPDAImageType.BMP
                Select Case eDestinationImageType
                    Case clsIFImportUI.MUGPDAImageType.JPEG
                        iFncReturn = ConvertBMPtoJPEG(sSourceFullFileName, sDestinationFullFileName)
                    Case clsIFImportUI.MUGPDAImageType.WSQ
                        ' The depth sent to the DLL is fixed inside ConvertBMPtoWSQ, so this path
                        ' ignores iDepth. dBitrate is passed on by value.
                        iFncReturn = ConvertBMPtoWSQ(sSourceFullFileName, sDestinationFullFileName, iWidth, iHeight, iPpi, dBitrate)
                    Case Else
                        m_sLastError = "Invalid ImageType conversion request: unhandled destination ImageType: " _
                                        & GetImageTypeFileExtension(eDestinationImageType)
                        Return iReturn


                End Select
            ' Only BMP can be a source. A JPEG or WSQ source is rejected here, before any file
            ' work.
            Case Else
                m_sLastError = "Invalid ImageType conversion request: unhandled source ImageType: " _
                                & GetImageTypeFileExtension(eSourceImageType)
                Return iReturn

        End Select

        ' On failure, ConvertBMPtoJPEG or ConvertBMPtoWSQ has already set m_sLastError, so it is left as is here.
        If iFncReturn <> 0 Then
            Return iReturn
        End If

        Return 0            ' success

' Each wrapper has its own On Error handler, so errors raised inside the wrappers are handled
' there. This handler only sees failures in ConvertImage's own statements.
ErrorHandler:

        m_sLastError = "MUGPDAImageConvert.ConvertBMPtoJPEG: " & Err.Number & " - " & Err.Description
        Return iReturn

    End Function

    Public Function ConvertBMPtoJPEG(ByVal sBmpFileName As String, ByVal sJpegFileName As String) As Integer


        On Error GoTo ErrorHandler

        ' Each name is copied into a StringBuilder so it matches the StringBuilder parameters in
        ' the Declare statement.
        Dim sbBmpFileName As New StringBuilder(sBmpFileName)
        Dim sbJpegFileName As New StringBuilder(sJpegFileName)
        Dim iReturn As Integer = 0
        Dim iErrorReturn As Integer = 1

        iReturn = fnConvertBmpToJpeg(sbBmpFileName, sbJpegFileName)

        If iReturn <> 0 Then
            m_sLastError = "MUGPDAImageConvert.ConvertBMPtoJPEG" & _
                                " -  fnConvertBmpToJpeg returned an unspecified error (Error Code - " & iReturn.ToString & ")."
            Return iErrorReturn
        End If

        Return 0        ' success

ErrorHandler:

        ' The message has three lines separated by CRLF: the VB error, Err.LastDllError, and
        ' Marshal.GetLastWin32Error. Each line reports the error code recorded after the last DLL
        ' call.
        m_sLastError = "MUGPDAImageConvert.ConvertBMPtoJPEG: " & Err.Number & " - " & Err.Description & vbCrLf _
                            & Err.LastDllError & vbCrLf _
                            & Marshal.GetLastWin32Error()
        Return iErrorReturn

    End Function

    Public Function ConvertBMPtoWSQ(ByVal sBmpFileName As String, ByVal sWsqFileName As String, _
                                    ByVal iWidth As Integer, ByVal iHeight As Integer, _
                                    ByVal iPpi As Integer, ByVal dBitrate As Double) As Integer


        On Error GoTo ErrorHandler

        Dim sbBmpFileName As New StringBuilder(sBmpFileName)
        Dim sbWsqFileName As New StringBuilder(sWsqFileName)
        Dim iReturn As Integer = 0
        Dim iErrorReturn As Integer = 1

        ' Depth is always the constant 8, whatever the caller passes.
        iReturn = fnConvertBmpToWsq(sbBmpFileName, sbWsqFileName, iWidth, iHeight, 8, iPpi, dBitrate)

        If iReturn <> 0 Then
            m_sLastError = "MUGPDAImageConvert.ConvertBMPtoWSQ" & _
                                " -  fnConvertBmpToWsq returned an unspecified error (Error Code - " & iReturn.ToString & ")."
            Return iErrorReturn
        End If

        Return 0        ' success

ErrorHandler:

        ' Unlike the JPEG wrapper, this message contains only the VB error number and description,
        ' with no DLL error codes.
        m_sLastError = "MUGPDAImageConvert.ConvertBMPtoWSQ: " & Err.Number & " - " & Err.Description
        Return iErrorReturn

    End Function

End Class
