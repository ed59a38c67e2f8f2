''' <summary>
''' Huffman coding of a file's bytes: 0 means success, 1 means failure, with the reason in LastError.
''' The output holds what a decoder needs: the input's length (4 bytes, little-endian), the code
''' length of each of the 256 byte values (256 bytes, 0 = value absent), then the canonical codes
''' (shorter codes first, equal lengths by byte value) of the input's bytes, first bit in a byte's
''' high bit, the last byte padded with zero bits.
''' </summary>
Public Class clsMUGPDAHuffman

    Private m_sLastError As String

    Public Sub New()
        m_sLastError = ""
    End Sub

    Public Function LastError() As String
        Return m_sLastError
    End Function

    Public Function EncodeFile(ByVal sInFileName As String, ByVal sOutFileName As String) As Integer

        On Error GoTo ErrorHandler

        Dim oData() As Byte = System.IO.File.ReadAllBytes(sInFileName)
        Dim lCount(255) As Long
        Dim iLength(255) As Integer
        Dim lCode(255) As Long
        Dim i As Integer

        For i = 0 To oData.Length - 1
            lCount(oData(i)) += 1
        Next

        ' Build the tree by joining the two lightest nodes until one is left; nodes 0-255 are the
        ' byte values, joined nodes follow. A code's length is its leaf's depth (at least 1).
        Dim lWeight(511) As Long
        Dim iParent(511) As Integer
        Dim bLive(511) As Boolean
        Dim iNodes As Integer = 256
        Dim iLive As Integer = 0
        For i = 0 To 255
            lWeight(i) = lCount(i)
            iParent(i) = -1
            bLive(i) = lCount(i) > 0
            If bLive(i) Then iLive += 1
        Next
        Do While iLive > 1
            Dim iA As Integer = -1, iB As Integer = -1
            For i = 0 To iNodes - 1
                If bLive(i) Then
                    If iA < 0 OrElse lWeight(i) < lWeight(iA) Then
                        iB = iA : iA = i
                    ElseIf iB < 0 OrElse lWeight(i) < lWeight(iB) Then
                        iB = i
                    End If
                End If
            Next
            lWeight(iNodes) = lWeight(iA) + lWeight(iB)
            iParent(iNodes) = -1
            bLive(iNodes) = True
            iParent(iA) = iNodes : iParent(iB) = iNodes
            bLive(iA) = False : bLive(iB) = False
            iNodes += 1
            iLive -= 1
        Loop
        For i = 0 To 255
            If lCount(i) > 0 Then
                Dim iNode As Integer = i
                iLength(i) = 1
                Do While iParent(iNode) >= 0 AndAlso iParent(iParent(iNode)) >= 0
                    iLength(i) += 1
                    iNode = iParent(iNode)
                Loop
            End If
        Next

        ' Canonical codes from the lengths alone, so the lengths are the whole table.
        Dim lNext As Long = 0
        Dim iLen As Integer
        For iLen = 1 To 63
            For i = 0 To 255
                If iLength(i) = iLen Then
                    lCode(i) = lNext
                    lNext += 1
                End If
            Next
            lNext <<= 1
        Next

        Dim oOut As New System.IO.MemoryStream
        oOut.Write(BitConverter.GetBytes(oData.Length), 0, 4)
        For i = 0 To 255
            oOut.WriteByte(CByte(iLength(i)))
        Next
        Dim iBits As Integer = 0
        Dim iByte As Integer = 0
        Dim b As Integer
        For i = 0 To oData.Length - 1
            For b = iLength(oData(i)) - 1 To 0 Step -1
                iByte = (iByte << 1) Or CInt((lCode(oData(i)) >> b) And 1)
                iBits += 1
                If iBits = 8 Then
                    oOut.WriteByte(CByte(iByte))
                    iBits = 0 : iByte = 0
                End If
            Next
        Next
        If iBits > 0 Then oOut.WriteByte(CByte(iByte << (8 - iBits)))
        System.IO.File.WriteAllBytes(sOutFileName, oOut.ToArray())

        Return 0        ' success

ErrorHandler:

        m_sLastError = "MUGPDAHuffman.EncodeFile: " & Err.Number & " - " & Err.Description
        Return 1

    End Function

End Class
