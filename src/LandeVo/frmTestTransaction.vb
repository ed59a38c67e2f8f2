''' <summary>
''' A modal dialog for choosing one of five preset test cases. Each case maps to two finger codes
''' and two bitmap file names. Display blocks on ShowDialog while the button handlers fill the
''' fields and close the form, then copies the fields out through its ByRef arguments. The menu
''' items route to the same handlers.
''' </summary>
Public Class frmTestTransaction

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' m_bOK starts as False, so closing the form any way other than OK, such as from the title
    ''' bar, makes Display return False.
    ''' </summary>
    Private m_bOK As Boolean
    Private m_sPrintFileName1 As String = String.Empty
    Private m_sPrintFileName2 As String = String.Empty
    Private m_sFinger1 As String = String.Empty
    Private m_sFinger2 As String = String.Empty

    ''' <summary>
    ''' The outputs are read only after ShowDialog returns. On cancel, the fields keep their earlier
    ''' values: empty strings on the first show, or the last accepted choice if the form is shown
    ''' again.
    ''' </summary>
    Public Function Display(ByRef sFinger1 As String, ByRef sFinger2 As String, ByRef sPrintFileName1 As String, ByRef sPrintFileName2 As String) As Boolean
        Me.ShowDialog()
        sFinger1 = m_sFinger1
        sFinger2 = m_sFinger2
        sPrintFileName1 = m_sPrintFileName1
        sPrintFileName2 = m_sPrintFileName2
        Return m_bOK
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        m_bOK = False
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' If no radio button is checked, no branch runs and the strings keep their prior values,
        ' yet m_bOK is still set to True below.
        If (rbRIDHIT.Checked = True) Then
            m_sPrintFileName1 = "RIDHIT_7.BMP"
            m_sPrintFileName2 = "RIDHIT_8.BMP"
            m_sFinger1 = "LI"
            m_sFinger2 = "LM"
        ElseIf (rbRISCHITRIDHIT.Checked = True) Then
            m_sPrintFileName1 = "RISCHITRIDHIT_2.BMP"
            m_sPrintFileName2 = "RISCHITRIDHIT_3.BMP"
            m_sFinger1 = "RI"
            m_sFinger2 = "RM"
        ElseIf (rbRISCHITRIDNOHIT.Checked = True) Then
            m_sPrintFileName1 = "RISCHITRIDNOHIT_2.BMP"
            m_sPrintFileName2 = "RISCHITRIDNOHIT_7.BMP"
            m_sFinger1 = "RI"
            m_sFinger2 = "LI"
        ElseIf (rbRISCNOHITRIDHIT.Checked = True) Then
            m_sPrintFileName1 = "RISCNOHITRIDHIT_2.BMP"
            m_sPrintFileName2 = "RISCNOHITRIDHIT_3.BMP"
            m_sFinger1 = "RI"
            m_sFinger2 = "RM"
        ElseIf (rbFBINOMATCH.Checked = True) Then
            m_sPrintFileName1 = "FBINOMATCH_7.BMP"
            m_sPrintFileName2 = "FBINOMATCH_8.BMP"
            m_sFinger1 = "LI"
            m_sFinger2 = "LM"
        End If

        m_bOK = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reuses the button handler so the menu and the button give the same result.
    ''' </summary>
    Private Sub mnuOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOK.Click
        btnOK_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Reuses the cancel handler, so m_bOK becomes False before the form closes.
    ''' </summary>
    Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        btnCancel_Click(sender, e)
    End Sub
End Class
