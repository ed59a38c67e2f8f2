''' <summary>
''' Lets the user pick a BMP fingerprint image, shows it scaled to fit the picture box, and, once
''' the user confirms, passes the file path to a quality-check component. That component's quality,
''' minutiae, core and delta counts then fill four text boxes. The picture box's first size is
''' captured once and serves as the bounding box for every later image. Any runtime error jumps to a
''' handler that reports its number and description.
''' </summary>
Public Class FC2_QCTest

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	''' <summary>
	''' -1 means the original picture box size is not yet recorded; the first load stores it, so
	''' later resizing of pbImage never shrinks the bound.
	''' </summary>
	Private lMAXPbWidth As Long = -1
	Private lMAXPbHeight As Long = -1
	Private m_oBitmap As System.Drawing.Bitmap

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

		On Error GoTo FileError

		' Detaching the image before disposing keeps the picture box from painting a disposed
		' bitmap.
		If (Not (m_oBitmap Is Nothing)) Then
			pbImage.Image = Nothing
			m_oBitmap.Dispose()
			m_oBitmap = Nothing
		End If

		TxtQuality.Text = ""
		TxtMinutiae.Text = ""
		TxtCore.Text = ""
		TxtDelta.Text = ""

		OpenFileDialog.FilterIndex = 0
		OpenFileDialog.Filter = "Bitmap files(*.bmp)|*.bmp"

		If OpenFileDialog.ShowDialog = DialogResult.OK Then

			Dim sFingerprintFileFP As String = OpenFileDialog.FileName
			m_oBitmap = New System.Drawing.Bitmap(sFingerprintFileFP)

			If lMAXPbHeight = -1 Then
				lMAXPbHeight = pbImage.Height
				lMAXPbWidth = pbImage.Width
			End If

			Dim dScale As Double
			' Fit to height first, then to width if the image would be too wide: with a 300x200
			' bound and a 400x400 image, the scale is 0.5, giving 200 wide, which fits, so the
			' image shows at 200x200.
			dScale = CDbl(lMAXPbHeight) / m_oBitmap.Height

			If (m_oBitmap.Width * dScale > lMAXPbWidth) Then
				dScale = CDbl(lMAXPbWidth) / m_oBitmap.Width
			End If

			pbImage.Height = CInt(m_oBitmap.Height * dScale)
			pbImage.Width = CInt(m_oBitmap.Width * dScale)
			pbImage.SizeMode = PictureBoxSizeMode.StretchImage
			pbImage.Image = m_oBitmap
			pbImage.Refresh()

			If MsgBoxResult.Ok = MsgBox("Fingerprintf File: " & sFingerprintFileFP, MsgBoxStyle.OkCancel, _
				   "BMP File") Then

				Dim oQCHandler As New MUGPDAFPQualityCheck.clsMUGPDAFPQualityCheck

				Dim lQuality As Integer
				Dim lMinutiae As Integer
				Dim lCores As Integer
				Dim lDeltas As Integer


				Dim lRet As Integer = oQCHandler.QualityCheckFC2(sFingerprintFileFP, _
				lQuality, lMinutiae, lCores, lDeltas)

				' A nonzero return is failure; the result boxes stay empty because they were
				' cleared earlier.
				If lRet <> 0 Then

					MsgBox(oQCHandler.LastError(), MsgBoxStyle.OkOnly, Me.Text)
					oQCHandler = Nothing
					Exit Sub
				End If

				oQCHandler = Nothing

				TxtQuality.Text = lQuality.ToString
				TxtMinutiae.Text = lMinutiae.ToString
				TxtCore.Text = lCores.ToString
				TxtDelta.Text = lDeltas.ToString

			End If
		End If
		Exit Sub

FileError:

		MsgBox("Error (FC2_QCTest): " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)


	End Sub

	Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
		Application.Exit()
	End Sub
End Class
