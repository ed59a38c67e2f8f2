''' <summary>
''' A small record store in two XML files in Path: the schema (SchemaFileName) names the fields,
''' the data file (DBFileName) holds the records. Rows are Object() in schema order; the first
''' field is the key that InsertRow assigns. Fields of Type="Binary" hold Byte() (base64 in the
''' file); the others come back from the file as strings. Rows are handed out by reference, so a
''' retrieved row is the stored one. 0 means success, 1 means failure, with the reason in LastError.
''' </summary>
Public Class clsMUGPDAXMLDB

    ''' <summary>
    ''' One schema field. sName is the element name the field takes inside each Record, and bBinary
    ''' marks Type="Binary" fields, whose Byte() values are stored as base64.
    ''' </summary>
    Public Class clsField
        Public sName As String
        Public bBinary As Boolean
    End Class

    Private m_sPath As String = ""
    Private m_sSchemaFileName As String = ""
    Private m_sDBFileName As String = ""
    Private m_lMaxRecords As Long = 0     ' 0 keeps every record
    ''' <summary>
    ''' Empty until Init reads the schema. SaveXMLDB takes an empty array to mean nothing is loaded.
    ''' </summary>
    Private m_oFields() As clsField = New clsField() {}
    ''' <summary>
    ''' Rows keep load order, then insertion order. SearchDB and RetrieveRowByIndex use positions in
    ''' this list, so positions shift when a row is deleted or trimmed.
    ''' </summary>
    Private m_oRows As New List(Of Object())    ' oldest first
    Private m_sLastError As String = ""

    ''' <summary>
    ''' Path is joined to the file names by plain concatenation, so it needs its trailing separator:
    ''' "\data\" and "db.xml" give "\data\db.xml".
    ''' </summary>
    Public Property Path() As String
        Get
            Return Me.m_sPath
        End Get
        Set(ByVal sVal As String)
            Me.m_sPath = sVal
        End Set
    End Property

    Public Property SchemaFileName() As String
        Get
            Return Me.m_sSchemaFileName
        End Get
        Set(ByVal sVal As String)
            Me.m_sSchemaFileName = sVal
        End Set
    End Property

    Public Property DBFileName() As String
        Get
            Return Me.m_sDBFileName
        End Get
        Set(ByVal sVal As String)
            Me.m_sDBFileName = sVal
        End Set
    End Property

    ''' <summary>InsertRow drops the oldest records beyond this number.</summary>
    Public Property MaxRecords() As Long
        Get
            Return Me.m_lMaxRecords
        End Get
        Set(ByVal lVal As Long)
            Me.m_lMaxRecords = lVal
        End Set
    End Property

    Public Function LastError() As String
        Return Me.m_sLastError
    End Function

    Public Function NumFields() As Integer
        Return Me.m_oFields.Length
    End Function

    ''' <summary>
    ''' Returns the stored array itself, so a caller changing its entries changes the schema this
    ''' store uses.
    ''' </summary>
    Public Function Fields() As clsField()
        Return Me.m_oFields
    End Function

    ' Read the schema, then the records of the data file (no data file: no records yet)
    Public Function Init() As Integer
        On Error GoTo ErrorHandler
        Dim oSchema As New XmlDocument()
        Dim oDB As XmlDocument
        Dim oNodes As XmlNodeList
        Dim oRecord As XmlElement
        Dim oValue As XmlElement
        Dim oRow() As Object
        Dim i As Integer

        ' Clearing first makes a repeated Init reload rather than append. If loading then fails,
        ' the fields and rows read so far stay in place.
        Me.Uninit()
        oSchema.Load(Me.m_sPath & Me.m_sSchemaFileName)
        ' Only Field elements directly under the schema's root are read. With none, ReDim to -1
        ' gives an empty field array.
        oNodes = oSchema.DocumentElement.SelectNodes("Field")
        ReDim Me.m_oFields(oNodes.Count - 1)
        For i = 0 To oNodes.Count - 1
            Me.m_oFields(i) = New clsField()
            Me.m_oFields(i).sName = CType(oNodes(i), XmlElement).GetAttribute("Name")
            ' The test is case-sensitive. A missing Type attribute gives "" from GetAttribute, so
            ' the field is text.
            Me.m_oFields(i).bBinary = (CType(oNodes(i), XmlElement).GetAttribute("Type") = "Binary")
        Next

        If File.Exists(Me.m_sPath & Me.m_sDBFileName) Then
            oDB = New XmlDocument()
            oDB.Load(Me.m_sPath & Me.m_sDBFileName)
            ' Each Record's children are looked up by field name; elements not named in the schema
            ' are not read, so the next save drops them.
            For Each oRecord In oDB.DocumentElement.SelectNodes("Record")
                ReDim oRow(Me.m_oFields.Length - 1)
                For i = 0 To Me.m_oFields.Length - 1
                    ' The element indexer returns the first child with that name, or Nothing when
                    ' there is none, which leaves the field Nothing.
                    oValue = oRecord(Me.m_oFields(i).sName)
                    If oValue Is Nothing Then
                        oRow(i) = Nothing
                    ElseIf Me.m_oFields(i).bBinary Then
                        oRow(i) = Convert.FromBase64String(oValue.InnerText)
                    Else
                        ' Text fields come back as String whatever type was stored, so keys loaded
                        ' from the file are strings until converted with CLng.
                        oRow(i) = oValue.InnerText
                    End If
                Next
                Me.m_oRows.Add(oRow)
            Next
        End If
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".Init): " & _
            Err.Number & " - " & Err.Description
        Return 1
    End Function

    ''' <summary>
    ''' Leaves the files untouched. Until Init runs again, SaveXMLDB writes nothing.
    ''' </summary>
    Public Sub Uninit()
        Me.m_oRows.Clear()
        Me.m_oFields = New clsField() {}
    End Sub

    ' Write every record to the data file; a field that is Nothing is left out
    Public Function SaveXMLDB() As Integer
        On Error GoTo ErrorHandler
        Dim oDB As New XmlDocument()
        Dim oRow() As Object
        Dim oRecord As XmlElement
        Dim oValue As XmlElement
        Dim i As Integer

        ' Before Init (or after Uninit) nothing is loaded, so the file keeps its records.
        If Me.m_oFields.Length = 0 Then Return 0

        ' The whole data file is rebuilt from memory and overwrites the old one, with an XMLDB
        ' root and one Record per row in list order.
        oDB.AppendChild(oDB.CreateXmlDeclaration("1.0", "utf-8", Nothing))
        oDB.AppendChild(oDB.CreateElement("XMLDB"))
        For Each oRow In Me.m_oRows
            oRecord = oDB.CreateElement("Record")
            For i = 0 To Me.m_oFields.Length - 1
                ' Leaving out Nothing values lets Init read them back as Nothing, whereas an empty
                ' string is written as an empty element and reads back as "".
                If Not oRow(i) Is Nothing Then
                    oValue = oDB.CreateElement(Me.m_oFields(i).sName)
                    If Me.m_oFields(i).bBinary Then
                        oValue.InnerText = Convert.ToBase64String(CType(oRow(i), Byte()))
                    Else
                        ' CStr turns other values into text, e.g. the Long key 5 is written as "5"
                        ' and read back by Init as a string.
                        oValue.InnerText = CStr(oRow(i))
                    End If
                    oRecord.AppendChild(oValue)
                End If
            Next
            oDB.DocumentElement.AppendChild(oRecord)
        Next
        oDB.Save(Me.m_sPath & Me.m_sDBFileName)
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".SaveXMLDB): " & _
            Err.Number & " - " & Err.Description
        Return 1
    End Function

    ''' <summary>
    ''' A linear, case-sensitive match on the name. On a miss, lIndex keeps its value and LastError
    ''' is set.
    ''' </summary>
    Public Function GetFieldIndex(ByVal sName As String, ByRef lIndex As Long) As Integer
        Dim i As Integer

        For i = 0 To Me.m_oFields.Length - 1
            If String.Equals(Me.m_oFields(i).sName, sName) Then
                lIndex = i
                Return 0
            End If
        Next
        Me.m_sLastError = "Unknown field name: " & sName
        Return 1
    End Function

    Public Function SetFieldValue(ByVal sName As String, ByVal oValue As Object, ByVal oDataRow() As Object) As Integer
        On Error GoTo ErrorHandler
        Dim lIndex As Long

        ' An unknown name returns 1 with GetFieldIndex's message. An index beyond the row's length
        ' raises and is handled below.
        If Not Me.GetFieldIndex(sName, lIndex) = 0 Then Return 1
        ' Writes into the caller's array. When that array is a stored row, the store changes
        ' without UpdateRow.
        oDataRow(lIndex) = oValue
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".SetFieldValue): " & _
            Err.Number & " - " & Err.Description
        Return 1
    End Function

    Public Function GetFieldValue(ByVal sName As String, ByRef oValue As Object, ByVal oDataRow() As Object) As Integer
        On Error GoTo ErrorHandler
        Dim lIndex As Long

        If Not Me.GetFieldIndex(sName, lIndex) = 0 Then Return 1
        oValue = oDataRow(lIndex)
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".GetFieldValue): " & _
            Err.Number & " - " & Err.Description
        Return 1
    End Function

    ' Give the row the next key (one above the highest), store it and drop the oldest rows
    ' beyond MaxRecords
    Public Function InsertRow(ByVal oDataRow() As Object) As Integer
        On Error GoTo ErrorHandler
        Dim oRow() As Object
        Dim lKey As Long = 0

        ' CLng accepts both numeric keys and string keys loaded from the file: keys "3", 7 and "5"
        ' give the new key 8. A non-numeric key raises, and the row is not stored.
        For Each oRow In Me.m_oRows
            If CLng(oRow(0)) > lKey Then lKey = CLng(oRow(0))
        Next
        ' The key is written into the caller's array, which is stored as it is, so the caller
        ' holds the stored row.
        oDataRow(0) = lKey + 1
        Me.m_oRows.Add(oDataRow)
        ' With MaxRecords 3 and three rows, a fourth insert removes index 0, the oldest. The new
        ' row is last, so it is never the one removed.
        Do While Me.m_lMaxRecords > 0 And Me.m_oRows.Count > Me.m_lMaxRecords
            Me.m_oRows.RemoveAt(0)
        Loop
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".InsertRow): " & _
            Err.Number & " - " & Err.Description
        Return 1
    End Function

    ' Replace the stored row that has the same key
    Public Function UpdateRow(ByVal oDataRow() As Object) As Integer
        On Error GoTo ErrorHandler
        ' The key is taken from the row itself, so an update cannot change a key. No match returns
        ' 1 with FindRow's message.
        Dim iIndex As Integer = Me.FindRow(CLng(oDataRow(0)))

        If iIndex < 0 Then Return 1
        ' The caller's array takes the old row's place, keeping its position in the list.
        Me.m_oRows(iIndex) = oDataRow
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".UpdateRow): " & _
            Err.Number & " - " & Err.Description
        Return 1
    End Function

    ' lIndex: the row's position, as SearchDB gives it
    Public Function RetrieveRowByIndex(ByVal lIndex As Long, ByRef oDataRow() As Object) As Integer
        On Error GoTo ErrorHandler

        ' An index out of range raises and returns 1. Indexes from an earlier SearchDB can name
        ' another row after a delete or trim.
        oDataRow = Me.m_oRows(CInt(lIndex))
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".RetrieveRowByIndex): " & _
            Err.Number & " - " & Err.Description
        Return 1
    End Function

    Public Function RetrieveRowByKey(ByVal lKey As Long, ByRef oDataRow() As Object, ByRef bFound As Boolean) As Integer
        On Error GoTo ErrorHandler
        ' A missing key still returns 0, with bFound False and oDataRow unchanged, although
        ' FindRow has set LastError.
        Dim iIndex As Integer = Me.FindRow(lKey)

        bFound = (iIndex >= 0)
        If bFound Then oDataRow = Me.m_oRows(iIndex)
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".RetrieveRowByKey): " & _
            Err.Number & " - " & Err.Description
        Return 1
    End Function

    Public Function DeleteRowByKey(ByVal lKey As Long) As Integer
        On Error GoTo ErrorHandler
        Dim iIndex As Integer = Me.FindRow(lKey)

        If iIndex < 0 Then Return 1
        ' Later rows move down one position, which changes their indexes.
        Me.m_oRows.RemoveAt(iIndex)
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".DeleteRowByKey): " & _
            Err.Number & " - " & Err.Description
        Return 1
    End Function

    ' The indexes of the rows whose values equal (as text) every field that is set in oPattern
    Public Function SearchDB(ByVal oPattern() As Object, ByRef lIndexes() As Long, ByRef lNumMatches As Long) As Integer
        On Error GoTo ErrorHandler
        Dim oMatches As New List(Of Long)
        Dim bMatch As Boolean
        Dim iRow As Integer
        Dim i As Integer

        For iRow = 0 To Me.m_oRows.Count - 1
            bMatch = True
            For i = 0 To Me.m_oFields.Length - 1
                ' Only fields set in the pattern are tested, so an all-Nothing pattern matches
                ' every row. Text comparison lets a pattern value 5 match a loaded "5". oPattern
                ' needs at least as many entries as there are fields.
                If Not oPattern(i) Is Nothing Then
                    If Not String.Equals(CStr(oPattern(i)), CStr(Me.m_oRows(iRow)(i))) Then bMatch = False
                End If
            Next
            ' Matches are collected as ascending row positions, ready for RetrieveRowByIndex.
            If bMatch Then oMatches.Add(iRow)
        Next
        lIndexes = oMatches.ToArray()
        lNumMatches = oMatches.Count
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".SearchDB): " & _
            Err.Number & " - " & Err.Description
        Return 1
    End Function

    ' One item a record, oldest first, with the non-binary fields as columns: the second field
    ' first, the key second, then the rest. LVColor, when set, names the row's back colour.
    Public Function FillListView(ByVal lvList As ListView) As Integer
        On Error GoTo ErrorHandler
        Dim oColumns As New List(Of Integer)
        Dim oRow() As Object
        Dim oItem As ListViewItem
        Dim lColorIndex As Long = -1
        Dim i As Integer

        ' Fields Key, Name, Photo (binary), Date give the columns Name, Key, Date. Field 1 is
        ' added even when binary, and a one-field schema shows only the key.
        If Me.m_oFields.Length > 1 Then oColumns.Add(1)
        oColumns.Add(0)
        For i = 2 To Me.m_oFields.Length - 1
            If Not Me.m_oFields(i).bBinary Then oColumns.Add(i)
        Next
        ' The return value is ignored. Without an LVColor field, lColorIndex stays -1 and no row
        ' is coloured, but LastError now holds the unknown-name message.
        Me.GetFieldIndex("LVColor", lColorIndex)

        lvList.BeginUpdate()
        lvList.Items.Clear()
        lvList.Columns.Clear()
        For Each i In oColumns
            ' A width of -2 sizes each column to fit its header text.
            lvList.Columns.Add(Me.m_oFields(i).sName, -2, HorizontalAlignment.Left)
        Next
        For Each oRow In Me.m_oRows
            oItem = New ListViewItem(CStr(oRow(oColumns(0))))
            For i = 1 To oColumns.Count - 1
                oItem.SubItems.Add(CStr(oRow(oColumns(i))))
            Next
            If lColorIndex >= 0 AndAlso CStr(oRow(lColorIndex)) <> "" Then
                ' The stored text is proper-cased before the colour name is looked up, e.g. "red"
                ' becomes "Red".
                oItem.BackColor = Color.FromName(StrConv(CStr(oRow(lColorIndex)), VbStrConv.ProperCase))
            End If
            lvList.Items.Add(oItem)
        Next
        lvList.EndUpdate()
        Return 0

ErrorHandler:
        ' Balances BeginUpdate so the list is drawn again after a failure.
        lvList.EndUpdate()
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".FillListView): " & _
            Err.Number & " - " & Err.Description
        Return 1
    End Function

    ' Show the record's fields (name: value) and its images in a dialog; empty fields only when
    ' bShowEmptyFields
    Public Function DisplayRecordByKey(ByVal lKey As Long, ByVal bShowEmptyFields As Boolean) As Integer
        On Error GoTo ErrorHandler
        Dim iIndex As Integer = Me.FindRow(lKey)
        Dim oRow() As Object
        Dim oForm As Form
        Dim oPanel As FlowLayoutPanel
        Dim oLabel As Label
        Dim oPicture As PictureBox
        Dim oButton As Button
        Dim i As Integer

        ' An unknown key returns 1 with FindRow's message and shows no dialog.
        If iIndex < 0 Then Return 1
        oRow = Me.m_oRows(iIndex)

        oForm = New Form()
        oForm.Text = "Record " & lKey
        oPanel = New FlowLayoutPanel()
        oPanel.Dock = DockStyle.Fill
        oPanel.FlowDirection = FlowDirection.TopDown
        oPanel.WrapContents = False
        oPanel.AutoScroll = True
        oForm.Controls.Add(oPanel)
        For i = 0 To Me.m_oFields.Length - 1
            If Me.m_oFields(i).bBinary Then
                ' Binary fields appear only when they hold bytes. Bytes that cannot be read as an
                ' image give a label with their count, e.g. "Print: 12345 bytes".
                If Not oRow(i) Is Nothing AndAlso CType(oRow(i), Byte()).Length > 0 Then
                    oLabel = New Label()
                    oLabel.AutoSize = True
                    oLabel.Text = Me.m_oFields(i).sName & ":"
                    oPanel.Controls.Add(oLabel)
                    oPicture = New PictureBox()
                    oPicture.Size = New Size(160, 160)
                    oPicture.SizeMode = PictureBoxSizeMode.Zoom
                    oPicture.Image = Me.ToImage(CType(oRow(i), Byte()))
                    If oPicture.Image Is Nothing Then
                        oLabel.Text &= " " & CType(oRow(i), Byte()).Length & " bytes"
                    Else
                        oPanel.Controls.Add(oPicture)
                    End If
                End If
            ElseIf bShowEmptyFields Or CStr(oRow(i)) <> "" Then
                ' Text fields appear when bShowEmptyFields is set or their text is not empty.
                oLabel = New Label()
                oLabel.AutoSize = True
                oLabel.Text = Me.m_oFields(i).sName & ": " & CStr(oRow(i))
                oPanel.Controls.Add(oLabel)
            End If
        Next
        oButton = New Button()
        oButton.Text = "OK"
        ' Clicking sets the dialog result and so closes the modal form, and AcceptButton lets
        ' Enter do the same.
        oButton.DialogResult = DialogResult.OK
        oPanel.Controls.Add(oButton)
        oForm.AcceptButton = oButton
        oForm.ShowDialog()
        oForm.Dispose()
        Return 0

ErrorHandler:
        Me.m_sLastError = "Error (" & Me.GetType().ToString() & ".DisplayRecordByKey): " & _
            Err.Number & " - " & Err.Description
        Return 1
    End Function

    ' The image the bytes hold, or Nothing where System.Drawing can not read them (a WSQ print)
    Private Function ToImage(ByVal oData() As Byte) As Image
        Try
            ' The stream is left open because an Image read from a stream keeps using it.
            Return Image.FromStream(New MemoryStream(oData))
        Catch
            Return Nothing
        End Try
    End Function

    ' The position of the row with this key, else -1 with LastError set
    Private Function FindRow(ByVal lKey As Long) As Integer
        Dim i As Integer

        For i = 0 To Me.m_oRows.Count - 1
            ' Keys are compared after CLng, so a string key "5" from the file matches 5. If keys
            ' repeat, the first row wins.
            If CLng(Me.m_oRows(i)(0)) = lKey Then Return i
        Next
        Me.m_sLastError = "Record not found (key " & lKey & ")"
        Return -1
    End Function
End Class
