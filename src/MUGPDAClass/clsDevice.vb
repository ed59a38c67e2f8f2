''' <summary>
''' Asks the handheld for its name (registry Ident\Name), its id (the HAL device id) and its
''' hardware (the OEM text). The functions return 0 on success, 1 on failure with LastError set.
''' </summary>
Public Class clsDevice

    Private Const SPI_GETOEMINFO As Integer = 258
    Private Const IOCTL_HAL_GET_DEVICEID As Integer = &H1010054
    Private Const ERROR_INSUFFICIENT_BUFFER As Integer = 122
    ''' <summary>
    ''' The predefined registry root handle, passed to RegOpenKeyEx as the parent of the "Ident"
    ''' key.
    ''' </summary>
    Private Shared ReadOnly HKEY_LOCAL_MACHINE As New IntPtr(&H80000002)

    Private m_sLastError As String = ""

    <DllImport("coredll.dll", EntryPoint:="SystemParametersInfoW", SetLastError:=True)> _
    Private Shared Function SystemParametersInfo(ByVal uiAction As Integer, ByVal uiParam As Integer, _
            <[In](), Out()> ByVal pvParam() As Byte, ByVal fWinIni As Integer) As Integer
    End Function

    <DllImport("coredll.dll", SetLastError:=True)> _
    Private Shared Function KernelIoControl(ByVal dwIoControlCode As Integer, ByVal lpInBuf As IntPtr, _
            ByVal nInBufSize As Integer, <[In](), Out()> ByVal lpOutBuf() As Byte, _
            ByVal nOutBufSize As Integer, ByRef lpBytesReturned As Integer) As Integer
    End Function

    <DllImport("coredll.dll", EntryPoint:="RegOpenKeyExW", CharSet:=CharSet.Unicode)> _
    Private Shared Function RegOpenKeyEx(ByVal hKey As IntPtr, ByVal lpSubKey As String, _
            ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As IntPtr) As Integer
    End Function

    <DllImport("coredll.dll", EntryPoint:="RegQueryValueExW", CharSet:=CharSet.Unicode)> _
    Private Shared Function RegQueryValueEx(ByVal hKey As IntPtr, ByVal lpValueName As String, _
            ByVal lpReserved As IntPtr, ByRef lpType As Integer, <[In](), Out()> ByVal lpData() As Byte, _
            ByRef lpcbData As Integer) As Integer
    End Function

    <DllImport("coredll.dll")> _
    Private Shared Function RegCloseKey(ByVal hKey As IntPtr) As Integer
    End Function

    Public Function LastError() As String
        Return m_sLastError
    End Function

    Public Function GetDeviceName(ByRef sName As String) As Integer
        On Error GoTo ErrorHandler
        Dim hKey As IntPtr
        ' 512 bytes hold up to 256 UTF-16 characters; iSize carries the buffer size into the query
        ' and the count of bytes written back out.
        Dim oData(511) As Byte
        Dim iType As Integer
        Dim iSize As Integer = oData.Length
        Dim iRet As Integer

        iRet = RegOpenKeyEx(HKEY_LOCAL_MACHINE, "Ident", 0, 0, hKey)
        If iRet <> 0 Then
            m_sLastError = "clsDevice.GetDeviceName: RegOpenKeyEx returned " & iRet
            Return 1
        End If
        iRet = RegQueryValueEx(hKey, "Name", IntPtr.Zero, iType, oData, iSize)
        ' The key is closed before the query result is checked, so the handle is released on both
        ' the success and the failure path.
        RegCloseKey(hKey)
        If iRet <> 0 Then
            m_sLastError = "clsDevice.GetDeviceName: RegQueryValueEx returned " & iRet
            Return 1
        End If
        ' Only the iSize bytes written are decoded; the stored string ends in a null that TrimEnd
        ' strips, so "PDA1" arrives as 10 bytes and becomes "PDA1".
        sName = Encoding.Unicode.GetString(oData, 0, iSize).TrimEnd(Chr(0))
        Return 0
ErrorHandler:
        m_sLastError = "clsDevice.GetDeviceName: " & Err.Number & " - " & Err.Description
        Return 1
    End Function

    ''' <summary>
    ''' The HAL device id as hex: the preset id, a dash, the platform id.
    ''' </summary>
    Public Function GetDeviceId(ByRef sId As String) As Integer
        On Error GoTo ErrorHandler
        ' 20 bytes hold the five 32-bit header fields read below: total size, then offset and
        ' length of the preset id, then offset and length of the platform id.
        Dim oBuf(19) As Byte
        Dim iOut As Integer

        ' The first call with the bare header asks for the size of the whole DEVICE_ID.
        If KernelIoControl(IOCTL_HAL_GET_DEVICEID, IntPtr.Zero, 0, oBuf, oBuf.Length, iOut) = 0 Then
            ' Only a too-small buffer is expected here; the call has then written the total size
            ' it needs into the first four bytes.
            If Marshal.GetLastWin32Error() <> ERROR_INSUFFICIENT_BUFFER Then
                m_sLastError = "clsDevice.GetDeviceId: KernelIoControl error " & Marshal.GetLastWin32Error()
                Return 1
            End If
            ' ReDim without Preserve clears the header, but the second call fills the whole
            ' structure again, header included.
            ReDim oBuf(BitConverter.ToInt32(oBuf, 0) - 1)
            If KernelIoControl(IOCTL_HAL_GET_DEVICEID, IntPtr.Zero, 0, oBuf, oBuf.Length, iOut) = 0 Then
                m_sLastError = "clsDevice.GetDeviceId: KernelIoControl error " & Marshal.GetLastWin32Error()
                Return 1
            End If
        End If
        ' Each id is cut out by its offset and length: offset 20 and length 4 over bytes 0A 1B 2C
        ' 3D give "0A-1B-2C-3D", then "0A1B2C3D" once the dashes go; the two ids are joined by one
        ' dash.
        sId = BitConverter.ToString(oBuf, BitConverter.ToInt32(oBuf, 4), BitConverter.ToInt32(oBuf, 8)).Replace("-", "") & _
            "-" & BitConverter.ToString(oBuf, BitConverter.ToInt32(oBuf, 12), BitConverter.ToInt32(oBuf, 16)).Replace("-", "")
        Return 0
ErrorHandler:
        m_sLastError = "clsDevice.GetDeviceId: " & Err.Number & " - " & Err.Description
        Return 1
    End Function

    ''' <summary>
    ''' The model word of the OEM text ("Symbol MC75" gives "MC75"); "" with LastError set when the
    ''' device does not answer.
    ''' </summary>
    Public Function GetHardware() As String
        On Error GoTo ErrorHandler
        Dim oBuf(255) As Byte
        Dim sOemInfo As String

        ' A result of 0 means the call failed; its Win32 error can be read because the import sets
        ' SetLastError.
        If SystemParametersInfo(SPI_GETOEMINFO, oBuf.Length, oBuf, 0) = 0 Then
            m_sLastError = "clsDevice.GetHardware: SystemParametersInfo error " & Marshal.GetLastWin32Error()
            Return ""
        End If
        ' The buffer is read as UTF-16 and cut at the first null, so the unused zero bytes after
        ' the text are dropped.
        sOemInfo = Trim(Encoding.Unicode.GetString(oBuf).Split(Chr(0))(0))
        ' LastIndexOf gives -1 when there is no space, so Substring(0) returns the whole text; for
        ' "Symbol MC75" the last space is at 6 and the result starts at 7.
        Return sOemInfo.Substring(sOemInfo.LastIndexOf(" ") + 1)
ErrorHandler:
        m_sLastError = "clsDevice.GetHardware: " & Err.Number & " - " & Err.Description
        Return ""
    End Function

End Class
