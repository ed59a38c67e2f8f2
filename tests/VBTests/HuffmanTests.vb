' clsMUGPDAHuffman.EncodeFile.
Public Class HuffmanTests

    ' Decodes EncodeFile's output: length, 256 code lengths, canonical codes (first bit high).
    Private Function Decode(ByVal oIn() As Byte) As Byte()
        ' iCount(n) counts the byte values whose code is n bits long; oSorted lists them by
        ' length, then by value, which is the order canonical codes are given in.
        Dim iCount(63) As Integer
        Dim oSorted As New System.Collections.Generic.List(Of Byte)
        For iLen As Integer = 1 To 63
            For v As Integer = 0 To 255
                ' Bytes 4 to 259 hold each value's code length; 0 means the value has no code.
                If oIn(4 + v) = iLen Then iCount(iLen) += 1 : oSorted.Add(CByte(v))
            Next
        Next
        Dim oOut(BitConverter.ToInt32(oIn, 0) - 1) As Byte
        ' Code bits start after the 260-byte header (4 length bytes, 256 lengths) and are read
        ' high bit first.
        Dim iBit As Long = 260 * 8
        For n As Integer = 0 To oOut.Length - 1
            Dim lCode As Long = 0, lFirst As Long = 0, iIndex As Integer = 0
            For iLen As Integer = 1 To 63
                lCode = lCode Or ((oIn(CInt(iBit \ 8)) >> (7 - CInt(iBit Mod 8))) And 1)
                iBit += 1
                ' Codes of one length are consecutive from lFirst; with lengths A=1, B=2, C=2,
                ' bits "10" fail at length 1 (1-0 is not under 1), then lFirst becomes 2 and code
                ' 2 gives oSorted(1+0) = B.
                If lCode - lFirst < iCount(iLen) Then oOut(n) = oSorted(iIndex + CInt(lCode - lFirst)) : Exit For
                iIndex += iCount(iLen) : lFirst = (lFirst + iCount(iLen)) << 1 : lCode <<= 1
            Next
        Next
        Return oOut
    End Function

    <Fact> Public Sub SkewedFileShrinksAndDecodesBack()
        Dim sIn As String = Path.GetTempFileName()
        Dim oData(4999) As Byte
        Dim oRnd As New Random(4)
        For i As Integer = 0 To oData.Length - 1
            ' About 80% of bytes are "A" (65), so the encoding must shrink the file; seed 4 keeps
            ' the data the same on each run.
            oData(i) = If(oRnd.Next(10) < 8, CByte(65), CByte(oRnd.Next(256)))
        Next
        File.WriteAllBytes(sIn, oData)
        Dim oHuffman As New MUGPDAHuffman.clsMUGPDAHuffman
        Assert.Equal(0, oHuffman.EncodeFile(sIn, sIn & ".cmp"))
        Dim oOut() As Byte = File.ReadAllBytes(sIn & ".cmp")
        Assert.True(oOut.Length < oData.Length)
        Assert.Equal(oData, Decode(oOut))
    End Sub

    <Fact> Public Sub MissingFileFails()
        Dim oHuffman As New MUGPDAHuffman.clsMUGPDAHuffman
        Dim sIn As String = Path.Combine(Path.GetTempPath(), "absent" & Guid.NewGuid().ToString("N"))
        Assert.NotEqual(0, oHuffman.EncodeFile(sIn, sIn & ".cmp"))
        Assert.Contains("MUGPDAHuffman.EncodeFile", oHuffman.LastError())
    End Sub

End Class
