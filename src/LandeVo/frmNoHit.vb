''' <summary>
''' Shows a captured image in a modal dialog above a no-hit label and an OK button. Display stores
''' the image bytes and length, then ShowDialog raises Load. Load lays out the controls inside the
''' working area and then decodes the bytes and scales them into the picture box. PlaceControls must
''' run before DisplayImage because the scaling uses the picture box bounds and the working top and
''' width that PlaceControls records.
''' </summary>
Public Class frmNoHit

    Private m_oCapturedImage() As Byte
    Private m_lCapturedImageLength As Int64 = 0
    Private m_lWorkingTop As Int64 = 0
    Private m_lWorkingWidth As Int64 = 0
    Private m_sLastError As String = ""

    ''' <summary>
    ''' The array reference is kept rather than copied. Only the length is tested later, so a length
    ''' of zero shows no image whatever the array holds.
    ''' </summary>
    Public Sub Display(ByRef oCapturedImage() As Byte, ByVal lCaptureImageLength As Int64)

        m_oCapturedImage = oCapturedImage
        m_lCapturedImageLength = lCaptureImageLength
        Me.ShowDialog()
    End Sub

    Private Sub frmNoHit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DisplayInit()
    End Sub

    Private Sub DisplayInit()
        Dim lResult As Integer = 0

        ' Runtime errors from here or DisplayImage, such as bytes that do not decode as a bitmap,
        ' land at ErrorHandler.
        On Error GoTo ErrorHandler

        Call PlaceControls()


        lResult = DisplayImage()
        If lResult = RET_FAIL Then
            System.Windows.Forms.MessageBox.Show(m_sLastError, Me.Text)
        End If
        Exit Sub
ErrorHandler:
        System.Windows.Forms.MessageBox.Show("Error (DisplayInit): " & Err.Number & " - " & Err.Description, Me.Text)
    End Sub

    Private Sub PlaceControls()

        Dim lWindowTopPosition As Int64
        Dim lWindowLeftPosition As Int64
        Dim lWorkingFormHeight As Int64
        Dim lWorkingFormWidth As Int64

        Dim oDisplayForm As New MUGPDADisplayForm.clsMUGPDADisplayForm

        'Position and Size the Form
        Call oDisplayForm.GetWorkingDimensions(Me, lWindowTopPosition, lWindowLeftPosition, lWorkingFormHeight, lWorkingFormWidth, Me.InputPanel1)
        ' Layout runs bottom-up: the button sits 8 above the bottom and the label 6 above the
        ' button. The picture box fills the space from top + 3 down to 6 above the label.
        Me.btnOK.Top = (lWorkingFormHeight - Me.btnOK.Height) - 8
        Me.btnOK.Left = lWindowLeftPosition + 3
        Me.btnOK.Width = lWorkingFormWidth - 9
        Me.lblNoHit.Top = Me.btnOK.Top - Me.lblNoHit.Height - 6
        Me.lblNoHit.Width = Me.btnOK.Width
        Me.lblNoHit.Visible = True
        Me.pbImage.Top = lWindowTopPosition + 3
        Me.pbImage.Left = lWindowLeftPosition + 3
        Me.pbImage.Height = Me.lblNoHit.Top - Me.pbImage.Top - 6
        Me.pbImage.Width = Me.btnOK.Width

        ' Kept so that DisplayImage can re-centre the picture box after shrinking it.
        m_lWorkingTop = lWindowTopPosition
        m_lWorkingWidth = lWorkingFormWidth

        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Function DisplayImage() As Integer

        ' Defaults to failure, so the early Exit Function returns RET_FAIL with m_sLastError set.
        DisplayImage = RET_FAIL

        Dim SourceStream As System.IO.Stream
        Dim oBitmap As Bitmap = Nothing
        Dim lNewHeight As Int64
        Dim lNewWidth As Int64
        Dim dRatio As Double

        If m_lCapturedImageLength > 0 Then
            SourceStream = New System.IO.MemoryStream(m_oCapturedImage)
            oBitmap = New System.Drawing.Bitmap(SourceStream)
            lNewHeight = Me.pbImage.Height
            lNewWidth = Me.pbImage.Width
            ' Fits by height first, then by width if the image is too wide. For example, a 200x150
            ' box and a 400x200 bitmap give a ratio of 150/200 = 0.75, but 400*0.75 = 300 > 200.
            ' The ratio becomes 200/400 = 0.5, so the image is sized to 200x100.
            dRatio = lNewHeight / (oBitmap.Height)
            If ((oBitmap.Width) * dRatio) > lNewWidth Then
                dRatio = lNewWidth / (oBitmap.Width)
                If ((oBitmap.Width) * dRatio) > lNewWidth Then
                    m_sLastError = "Error trying to scale the image."
                    Exit Function
                End If
            End If
            Me.pbImage.Height = (oBitmap.Height) * dRatio
            Me.pbImage.Width = (oBitmap.Width) * dRatio
            ' Centres the image vertically in the original free band. In the example above, that
            ' band is 150 high, so a 100-high image is offset by 25.
            Me.pbImage.Top = (m_lWorkingTop + 3) + ((Me.lblNoHit.Top - (m_lWorkingTop + 3) - 6 - Me.pbImage.Height) / 2)
            Me.pbImage.Left = (m_lWorkingWidth - Me.pbImage.Width) / 2
            ' The box already has the bitmap's aspect ratio, so stretching only rescales the image
            ' and does not distort it.
            Me.pbImage.SizeMode = PictureBoxSizeMode.StretchImage
            Me.pbImage.Image = oBitmap
            Me.pbImage.Visible = True

        End If


        ' Also reached when the length is zero: nothing is decoded, and the result still counts as
        ' success.
        DisplayImage = RET_SUCCESS
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()

    End Sub

    Private Sub mnuOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOK.Click
        ' The menu item reuses the button handler, so both close the dialog.
        btnOK_Click(sender, e)
    End Sub
End Class
