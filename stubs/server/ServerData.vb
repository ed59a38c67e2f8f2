' Stand-in for the server's database: plain files in one data folder (given at start) that a tester
' can read and edit. Tables are CSV files with a header row (users.csv, images.csv, ...); stored
' images and prints are files in subfolders. Every service takes ServerData.Lock around its reads
' and writes.
Public Class ServerData
    Public Shared Folder As String
    Public Shared ReadOnly Lock As New Object

    ' Rows of a table as dictionaries keyed by column name (case-insensitive); none if it is missing.
    Public Shared Function ReadTable(ByVal sTable As String) As List(Of Dictionary(Of String, String))
        Dim oRows As New List(Of Dictionary(Of String, String))
        Dim sFile As String = Path.Combine(Folder, sTable)
        If Not File.Exists(sFile) Then Return oRows
        Dim sLines() As String = File.ReadAllLines(sFile)
        If sLines.Length = 0 Then Return oRows
        Dim sHeader() As String = SplitLine(sLines(0))
        For i As Integer = 1 To sLines.Length - 1
            If sLines(i).Trim() = "" Then Continue For
            Dim sValues() As String = SplitLine(sLines(i))
            Dim oRow As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For j As Integer = 0 To sHeader.Length - 1
                oRow(sHeader(j)) = If(j < sValues.Length, sValues(j), "")
            Next
            oRows.Add(oRow)
        Next
        Return oRows
    End Function

    ' The column names of a table, in file order.
    Public Shared Function ReadColumns(ByVal sTable As String) As String()
        Return SplitLine(File.ReadAllLines(Path.Combine(Folder, sTable))(0))
    End Function

    ' Writes the rows back with the given columns.
    Public Shared Sub WriteTable(ByVal sTable As String, ByVal sColumns() As String, ByVal oRows As List(Of Dictionary(Of String, String)))
        Dim oText As New System.Text.StringBuilder(JoinLine(sColumns) & vbLf)
        For Each oRow As Dictionary(Of String, String) In oRows
            Dim sValues(sColumns.Length - 1) As String
            For j As Integer = 0 To sColumns.Length - 1
                If oRow.ContainsKey(sColumns(j)) Then sValues(j) = oRow(sColumns(j)) Else sValues(j) = ""
            Next
            oText.Append(JoinLine(sValues) & vbLf)
        Next
        File.WriteAllText(Path.Combine(Folder, sTable), oText.ToString())
    End Sub

    ' Appends one row, writing the header first when the table is new.
    Public Shared Sub AppendRow(ByVal sTable As String, ByVal sColumns() As String, ByVal sValues() As String)
        Dim sFile As String = Path.Combine(Folder, sTable)
        If Not File.Exists(sFile) Then File.WriteAllText(sFile, JoinLine(sColumns) & vbLf)
        File.AppendAllText(sFile, JoinLine(sValues) & vbLf)
    End Sub

    ' Saves bytes as a new file <subfolder>/<n><suffix> and gives its name relative to Folder.
    Public Shared Function SaveFile(ByVal sSubFolder As String, ByVal sSuffix As String, ByVal oBytes() As Byte) As String
        Dim sDir As String = Path.Combine(Folder, sSubFolder)
        Directory.CreateDirectory(sDir)
        Dim n As Integer = Directory.GetFiles(sDir).Length + 1
        While File.Exists(Path.Combine(sDir, n & sSuffix))
            n += 1
        End While
        File.WriteAllBytes(Path.Combine(sDir, n & sSuffix), oBytes)
        Return sSubFolder & "/" & n & sSuffix
    End Function

    Private Shared Function SplitLine(ByVal sLine As String) As String()
        Dim oValues As New List(Of String)
        Dim oValue As New System.Text.StringBuilder()
        Dim bQuoted As Boolean = False
        For i As Integer = 0 To sLine.Length - 1
            Dim c As Char = sLine(i)
            If bQuoted Then
                If c = """"c AndAlso i + 1 < sLine.Length AndAlso sLine(i + 1) = """"c Then
                    oValue.Append(c) : i += 1
                ElseIf c = """"c Then
                    bQuoted = False
                Else
                    oValue.Append(c)
                End If
            ElseIf c = """"c Then
                bQuoted = True
            ElseIf c = ","c Then
                oValues.Add(oValue.ToString()) : oValue.Length = 0
            ElseIf c <> vbCr Then
                oValue.Append(c)
            End If
        Next
        oValues.Add(oValue.ToString())
        Return oValues.ToArray()
    End Function

    Private Shared Function JoinLine(ByVal sValues() As String) As String
        Dim sOut(sValues.Length - 1) As String
        For i As Integer = 0 To sValues.Length - 1
            Dim s As String = If(sValues(i), "")
            If s.IndexOfAny(New Char() {","c, """"c, ControlChars.Lf, ControlChars.Cr}) >= 0 Then s = """" & s.Replace("""", """""") & """"
            sOut(i) = s
        Next
        Return String.Join(",", sOut)
    End Function
End Class
