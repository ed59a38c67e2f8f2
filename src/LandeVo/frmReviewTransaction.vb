''' <summary>
''' Shows a modal dialog where the user reviews a transaction: picks a review description and edits
''' case number, reference number and comments. Display copies its arguments into fields, then
''' blocks on ShowDialog. A short timer fills the controls once the form loads. Only the OK path
''' copies the edited control values back into the fields, and Display then writes those fields to
''' the caller's ByRef arguments and returns the OK flag.
''' </summary>
Public Class frmReviewTransaction
    Private m_bOK As Boolean
    Private m_sTCN As String = ""
    Private m_sDescription As String = ""
    Private m_sCaseNumber As String = ""
    Private m_sReferenceNumber As String = ""
    Private m_sComments As String = ""
    Private m_oReviewDescriptions() As clsReviewDescription
    Private m_lNumReviewDescriptions As Long = 0
    Private m_sDefaultHitReviewDescription As String = ""
    Private m_sOtherReviewDescription As String = ""

    Public Function Display( _
        ByVal sDefaultHITReviewDescription As String, _
        ByVal sOtherReviewDescription As String, _
        ByVal oReviewDescriptions() As clsReviewDescription, _
        ByVal lNumReviewDescriptions As Long, _
        ByVal sTCN As String, _
        ByRef sDescription As String, _
        ByRef sCaseNumber As String, _
        ByRef sReferenceNumber As String, _
        ByRef sComments As String _
        ) As Boolean
        m_sDefaultHitReviewDescription = sDefaultHITReviewDescription
        m_sOtherReviewDescription = sOtherReviewDescription
        m_oReviewDescriptions = oReviewDescriptions
        m_lNumReviewDescriptions = lNumReviewDescriptions

        m_sTCN = sTCN
        m_sDescription = sDescription
        m_sCaseNumber = sCaseNumber
        m_sReferenceNumber = sReferenceNumber
        m_sComments = sComments

        ' Blocks until Close is called. Only the OK path changes the fields, so a cancel hands the
        ' caller's own values back unchanged.
        ShowDialog()

        sDescription = m_sDescription
        sCaseNumber = m_sCaseNumber
        sReferenceNumber = m_sReferenceNumber
        sComments = m_sComments

        Return m_bOK
    End Function

    Private Sub frmReviewTransaction_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The 10 ms timer puts control filling after Load has returned.
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is switched off first so the filling runs exactly once.
        Timer1.Enabled = False
        On Error GoTo ErrorHandler
        cboDescription.Items.Clear()
        Dim bSelectDescription As Boolean = False
        Dim i As Integer
        ' The loop trusts the count argument rather than the array length. A count larger than the
        ' array raises an error, which jumps to the handler and leaves the list part-filled.
        For i = 0 To m_lNumReviewDescriptions - 1
            ' An entry is listed if it is the "other" description, or if it is a hit (IsHit = 1)
            ' other than the default hit description. For example, the default hit entry is left
            ' out, while a non-hit entry appears only when it equals the "other" text.
            If (m_oReviewDescriptions(i).Description = m_sOtherReviewDescription) _
            Or (m_oReviewDescriptions(i).IsHit = 1 And m_oReviewDescriptions(i).Description <> m_sDefaultHitReviewDescription) Then
                cboDescription.Items.Add(m_oReviewDescriptions(i).Description)

                ' Records whether the incoming description is one of the listed items.
                If m_sDescription = m_oReviewDescriptions(i).Description Then bSelectDescription = True
            End If
        Next i

        txtTCN.Text = m_sTCN
        txtCaseNumber.Text = m_sCaseNumber
        txtReferenceNumber.Text = m_sReferenceNumber
        txtComments.Text = m_sComments

        ' The description is preselected only if it is in the list. Otherwise no item is
        ' preselected.
        If bSelectDescription Then
            cboDescription.SelectedItem = m_sDescription
        End If
        Return
ErrorHandler:
        MsgBox("Error (" & Me.GetType.ToString & ".Timer1_Tick): " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        m_bOK = False
        Me.Close()
    End Sub


    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        On Error GoTo ErrorHandler
        ' An empty description keeps the dialog open and returns focus to the combo box.
        If cboDescription.Text = "" Then
            MsgBox("Description is required.", MsgBoxStyle.OkOnly, Me.Text)
            cboDescription.Focus()
            Return
        End If

        ' The TCN is display-only and is never read back.
        m_sDescription = cboDescription.Text
        m_sCaseNumber = txtCaseNumber.Text
        m_sReferenceNumber = txtReferenceNumber.Text
        m_sComments = txtComments.Text
        m_bOK = True
        Me.Close()
        Return
ErrorHandler:
        MsgBox("Error (" & Me.GetType.ToString & ".Timer1_Tick): " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)
    End Sub

    Private Sub mnuOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOK.Click
        ' The menu items reuse the button handlers, so both paths apply the same validation and
        ' results.
        btnOK_Click(sender, e)
    End Sub

    Private Sub mnuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        btnCancel_Click(sender, e)
    End Sub

End Class
