' clsMUGPDAXMLDB with the schema that ships with LandeVo (src/LandeVo/XMLDBSchema_FLRapidID.xml).
Public Class XMLDBTests

    ' A store in a fresh folder holding a copy of LandeVo's schema.
    Private Function NewDB(ByVal lMaxRecords As Long) As MUGPDAXMLDB.clsMUGPDAXMLDB
        ' This climbs parent directories from the test binaries until the repository-relative
        ' schema path exists.
        Dim sRoot As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(sRoot, "src/LandeVo/XMLDBSchema_FLRapidID.xml"))
            ' BaseDirectory ends in a separator, and GetDirectoryName of "/a/b/" is "/a/b", so
            ' without TrimEnd the first pass would not move up.
            sRoot = Path.GetDirectoryName(sRoot.TrimEnd("/"c))
        Loop
        ' The trailing "/" lets file names be appended directly, as the copy below does.
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()) & "/"
        Directory.CreateDirectory(sDir)
        File.Copy(Path.Combine(sRoot, "src/LandeVo/XMLDBSchema_FLRapidID.xml"), sDir & "XMLDBSchema_FLRapidID.xml")
        Dim oDB As New MUGPDAXMLDB.clsMUGPDAXMLDB()
        oDB.Path = sDir
        oDB.SchemaFileName = "XMLDBSchema_FLRapidID.xml"
        oDB.DBFileName = "XMLDB_FLRapidID.xml"
        oDB.MaxRecords = lMaxRecords
        Assert.Equal(0, oDB.Init())
        Return oDB
    End Function

    Private Function Insert(ByVal oDB As MUGPDAXMLDB.clsMUGPDAXMLDB, ByVal sStatus As String) As Object()
        ' A row is an array with one slot per schema field; VB array bounds are inclusive, hence
        ' NumFields() - 1.
        Dim oRow(oDB.NumFields() - 1) As Object
        Assert.Equal(0, oDB.SetFieldValue("Status", sStatus, oRow))
        Assert.Equal(0, oDB.SetFieldValue("Print01", New Byte() {1, 2, 3}, oRow))
        ' The store assigns RecordID itself: the first insert gets 1, the second 2, as later
        ' assertions show.
        Assert.Equal(0, oDB.InsertRow(oRow))
        Return oRow
    End Function

    <Fact> Public Sub RecordLifecycleThroughTheFile()
        Dim oDB As MUGPDAXMLDB.clsMUGPDAXMLDB = NewDB(10)
        Dim oRow() As Object = Nothing, lIndexes() As Long = Nothing, lNum As Long, bFound As Boolean
        Dim sValue As String = Nothing, oBytes() As Byte = Nothing
        Insert(oDB, "Complete")
        Insert(oDB, "Waiting to send")

        ' The search pattern sets only Status, leaving the other slots Nothing.
        Dim oPattern(oDB.NumFields() - 1) As Object
        oDB.SetFieldValue("Status", "Waiting to send", oPattern)
        Assert.Equal(0, oDB.SearchDB(oPattern, lIndexes, lNum))
        ' The match comes back as index 1, the position of the second inserted row.
        Assert.Equal(New Long() {1}, lIndexes)
        Assert.Equal(0, oDB.RetrieveRowByIndex(lIndexes(0), oRow))
        oDB.GetFieldValue("RecordID", sValue, oRow)
        ' Index 1 holds RecordID "2", so indexes are positions and RecordIDs are keys.
        Assert.Equal("2", sValue)
        ' The edit goes to a cloned array, so the stored row can change only through UpdateRow.
        oRow = CType(oRow.Clone(), Object())
        oDB.SetFieldValue("Status", "Sent", oRow)
        Assert.Equal(0, oDB.UpdateRow(oRow))
        Dim lv As New ListView()
        Assert.Equal(0, oDB.FillListView(lv))
        ' In the list view, the second item's column 1 shows that row's RecordID.
        Assert.Equal("2", lv.Items(1).SubItems(1).Text)

        ' Saving, then Uninit and Init, reloads from the XML file, so the status and the byte
        ' field must survive that round trip.
        Assert.Equal(0, oDB.SaveXMLDB())
        oDB.Uninit()
        Assert.Equal(0, oDB.Init())
        Assert.Equal(0, oDB.RetrieveRowByKey(2, oRow, bFound))
        Assert.True(bFound)
        oDB.GetFieldValue("Status", sValue, oRow)
        oDB.GetFieldValue("Print01", oBytes, oRow)
        Assert.Equal("Sent", sValue)
        Assert.Equal(New Byte() {1, 2, 3}, oBytes)

        Assert.Equal(0, oDB.DeleteRowByKey(2))
        oDB.RetrieveRowByKey(2, oRow, bFound)
        Assert.False(bFound)
        ' A second delete of the same key returns 1.
        Assert.Equal(1, oDB.DeleteRowByKey(2))
    End Sub

    <Fact> Public Sub MaxRecordsDropsTheOldest()
        Dim oDB As MUGPDAXMLDB.clsMUGPDAXMLDB = NewDB(2)
        Dim oRow() As Object = Nothing, bFound As Boolean
        ' With MaxRecords 2, the third insert pushes out the oldest row, key 1.
        Insert(oDB, "a") : Insert(oDB, "b") : Insert(oDB, "c")
        oDB.RetrieveRowByKey(1, oRow, bFound)
        Assert.False(bFound)
        oDB.RetrieveRowByKey(3, oRow, bFound)
        Assert.True(bFound)
        ' Only two rows remain, at indexes 0 and 1, so index 2 fails with 1.
        Assert.Equal(1, oDB.RetrieveRowByIndex(2, oRow))
    End Sub

    <Fact> Public Sub UnknownFieldAndMissingSchemaFail()
        Dim oDB As MUGPDAXMLDB.clsMUGPDAXMLDB = NewDB(10)
        Dim oRow(oDB.NumFields() - 1) As Object
        ' An unknown field name returns 1, and LastError names that field.
        Assert.Equal(1, oDB.SetFieldValue("NoSuchField", "x", oRow))
        Assert.Contains("NoSuchField", oDB.LastError())

        ' Re-running Init after changing the schema name fails because the file is absent, and the
        ' error names the file.
        oDB.SchemaFileName = "Missing.xml"
        Assert.Equal(1, oDB.Init())
        Assert.Contains("Missing.xml", oDB.LastError())
    End Sub
End Class
