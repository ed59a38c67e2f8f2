''' <summary>
''' The area of a form that its controls may use.
''' </summary>
Public Class clsMUGPDADisplayForm

    ''' <summary>
    ''' The form's client area (top, left, height, width), less the input panel's height when the
    ''' panel is enabled, since it then covers the bottom of the form.
    ''' </summary>
    Public Sub GetWorkingDimensions(ByVal oForm As Form, ByRef lTop As Long, ByRef lLeft As Long, _
            ByRef lHeight As Long, ByRef lWidth As Long, ByVal oInputPanel As InputPanel)
        lTop = oForm.ClientRectangle.Top
        lLeft = oForm.ClientRectangle.Left
        lWidth = oForm.ClientRectangle.Width
        lHeight = oForm.ClientRectangle.Height
        If oInputPanel.Enabled Then
            lHeight = lHeight - oInputPanel.Bounds.Height
        End If
    End Sub

End Class
