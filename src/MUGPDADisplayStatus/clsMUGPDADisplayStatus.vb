''' <summary>
''' A small status window shown over the program while it works (e.g. "Searching"). It does not
''' wait for the user: DisplayStatus shows it and returns, HideStatus hides it.
''' </summary>
Public Class clsMUGPDADisplayStatus

    Private m_oForm As Form
    Private m_oLabel As Label

    Public Sub DisplayStatus(ByVal sTitle As String, ByVal sText As String)
        If m_oForm Is Nothing Then
            m_oForm = New Form
            m_oForm.FormBorderStyle = FormBorderStyle.FixedDialog
            m_oForm.ControlBox = False
            m_oForm.ShowInTaskbar = False
            m_oForm.TopMost = True
            m_oForm.StartPosition = FormStartPosition.CenterScreen
            m_oForm.ClientSize = New Size(200, 60)
            m_oLabel = New Label
            m_oLabel.Dock = DockStyle.Fill
            m_oLabel.TextAlign = ContentAlignment.MiddleCenter
            m_oForm.Controls.Add(m_oLabel)
        End If
        m_oForm.Text = sTitle
        m_oLabel.Text = sText
        m_oForm.Show()
        ' The caller goes on working on this thread, so the window is painted now.
        m_oForm.Refresh()
        Application.DoEvents()
    End Sub

    Public Sub HideStatus()
        If Not m_oForm Is Nothing Then
            m_oForm.Hide()
            Application.DoEvents()
        End If
    End Sub

End Class
