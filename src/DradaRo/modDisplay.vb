Module modDisplay
    ''' <summary>
    ''' Fills a combo box with the clsCode items of a collection; each item shows its Description.
    ''' Returns 0 on success, else 1 with the error text in sError.
    ''' </summary>
    Public Function FillCodeList(ByVal cbo As System.Windows.Forms.ComboBox, ByVal col As Collection, ByRef sError As String) As Integer
        On Error GoTo ErrorHandler

        Dim oCode As MUGPDAClass.clsCode

        cbo.Items.Clear()
        For Each oCode In col
            cbo.Items.Add(oCode)
        Next

        Return 0

ErrorHandler:
        sError = "modDisplay.FillCodeList: " & CStr(Err.Number) & " - " & Err.Description
        Return 1
    End Function
End Module
