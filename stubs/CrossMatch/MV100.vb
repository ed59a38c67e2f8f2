' Stand-in for the CrossMatch.Hardware.Handheld assembly: the MV100 handheld's camera and
' fingerprint device, with only the members that the capture dialogs MUGPDAImageImportUIMV100
' (mugshot) and DradaRo (fingerprint) use. The frame is read from the image file named by the
' environment variable MV100_IMAGE (any format System.Drawing reads; made grey and fitted to the
' sensor's frame), else a generated grey ridge pattern. While the device is initialized and its
' parent form is shown, the arrow keys and Enter stand for its Up/Down/Left/Right/Middle buttons
' (DradaRo: Up = Live/Freeze; MUGPDAImageImportUIMV100: Left = Live/Freeze). MV100_BUSY, a count,
' makes that many Initialize calls answer False, as a busy or absent camera does (each such call
' counts it down).
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace CrossMatch.Hardware.Handheld

    Public Enum CaptureSource
        Finger
        GrayIndex
    End Enum

    Public Enum BitmapMode
        Scan
        MugShot
    End Enum

    Public Enum ButtonDirection
        Up
        Down
        Left
        Right
        Middle
    End Enum

    Public Class ButtonEventArgs
        Inherits EventArgs
        Private m_eDirection As ButtonDirection

        Public Sub New(ByVal eDirection As ButtonDirection)
            m_eDirection = eDirection
        End Sub

        Public ReadOnly Property Direction() As ButtonDirection
            Get
                Return m_eDirection
            End Get
        End Property
    End Class

    ''' <summary>Raised with a frozen frame; the frame itself is read through MV100.CurrentBitmap.</summary>
    Public Class ImageEventArgs
        Inherits EventArgs
    End Class

    Public Class MV100
        Implements IMessageFilter

        Public Event OnButtonPressed(ByVal sender As Object, ByVal e As ButtonEventArgs)
        Public Event OnFingerprintCaptured(ByVal sender As Object, ByVal e As ImageEventArgs)
        Public Event OnMugShotCaptured(ByVal sender As Object, ByVal e As ImageEventArgs)

        Private m_oParent As Form
        Private m_eSource As CaptureSource
        Private m_eMode As BitmapMode
        Private m_oLabel As Label
        Private m_oFrame As Bitmap
        Private m_hCurrent As IntPtr
        Private m_bInitialized As Boolean
        Private m_bCapturing As Boolean
        Private m_iTick As Integer
        Private WithEvents m_oLiveTimer As New Timer

        Public Property Parent() As Form
            Get
                Return m_oParent
            End Get
            Set(ByVal Value As Form)
                m_oParent = Value
            End Set
        End Property

        Public Property Source() As CaptureSource
            Get
                Return m_eSource
            End Get
            Set(ByVal Value As CaptureSource)
                m_eSource = Value
            End Set
        End Property

        Public ReadOnly Property IsCapturing() As Boolean
            Get
                Return m_bCapturing
            End Get
        End Property

        ''' <summary>Handle of the last frozen frame (IntPtr.Zero before the first freeze).</summary>
        Public ReadOnly Property CurrentBitmap() As IntPtr
            Get
                Return m_hCurrent
            End Get
        End Property

        Public Function Initialize() As Boolean
            Dim iBusy As Integer = Val(Environment.GetEnvironmentVariable("MV100_BUSY"))
            If iBusy > 0 Then
                Environment.SetEnvironmentVariable("MV100_BUSY", CStr(iBusy - 1))
                Return False
            End If
            If Not m_bInitialized Then Application.AddMessageFilter(Me)
            m_bInitialized = True
            Return True
        End Function

        Public Sub Uninitialize()
            m_oLiveTimer.Enabled = False
            m_bCapturing = False
            If m_bInitialized Then Application.RemoveMessageFilter(Me)
            m_bInitialized = False
        End Sub

        ''' <summary>Binds the label that live and frozen fingerprint frames are drawn into.</summary>
        Public Sub FingerLabel(ByVal oLabel As Label)
            m_oLabel = oLabel
        End Sub

        ''' <summary>Binds the label that live and frozen mugshot frames are drawn into.</summary>
        Public Sub MugShotLabel(ByVal oLabel As Label)
            m_oLabel = oLabel
        End Sub

        ''' <summary>Starts the live view. False when the device is not initialized or the frame can't be read.</summary>
        Public Function Capture(ByVal eSource As CaptureSource, ByVal eMode As BitmapMode) As Boolean
            If Not m_bInitialized Then Return False
            Try
                m_oFrame = ReadFrame(eMode)
            Catch
                Return False
            End Try
            m_eSource = eSource
            m_eMode = eMode
            m_bCapturing = True
            m_iTick = 0
            m_oLiveTimer.Interval = 100
            m_oLiveTimer.Enabled = True
            Return True
        End Function

        ''' <summary>Freezes the live view: the frame becomes CurrentBitmap and the capture event is raised.</summary>
        Public Sub StopDevice()
            If Not m_bCapturing Then Exit Sub
            m_oLiveTimer.Enabled = False
            m_bCapturing = False
            m_hCurrent = GCHandle.ToIntPtr(GCHandle.Alloc(m_oFrame))
            If m_eMode = BitmapMode.MugShot Then
                RaiseEvent OnMugShotCaptured(Me, New ImageEventArgs)
            Else
                RaiseEvent OnFingerprintCaptured(Me, New ImageEventArgs)
            End If
        End Sub

        ''' <summary>Draws a frozen frame into the bound label.</summary>
        Public Sub DrawBitmap(ByVal hBitmap As IntPtr)
            If hBitmap = IntPtr.Zero Then Exit Sub
            DrawFrame(CType(GCHandle.FromIntPtr(hBitmap).Target, Bitmap), -1)
        End Sub

        ''' <summary>Writes a frozen frame to a BMP file.</summary>
        Public Shared Sub SaveBitmap(ByVal sFileName As String, ByVal hBitmap As IntPtr)
            Dim oBitmap As Bitmap = CType(GCHandle.FromIntPtr(hBitmap).Target, Bitmap)
            Using oStream As New IO.FileStream(sFileName, IO.FileMode.Create, IO.FileAccess.Write)
                oBitmap.Save(oStream, ImageFormat.Bmp)
            End Using
        End Sub

        ' Live view: the frame with a moving scan line, redrawn ten times a second.
        Private Sub m_oLiveTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_oLiveTimer.Tick
            m_iTick += 1
            DrawFrame(m_oFrame, (m_iTick * 6) Mod m_oFrame.Height)
        End Sub

        Private Sub DrawFrame(ByVal oFrame As Bitmap, ByVal iScanLine As Integer)
            If m_oLabel Is Nothing OrElse Not m_oLabel.IsHandleCreated OrElse oFrame Is Nothing Then Exit Sub
            Dim dScale As Double = Math.Min(m_oLabel.Width / oFrame.Width, m_oLabel.Height / oFrame.Height)
            Dim oRect As New Rectangle(CInt((m_oLabel.Width - oFrame.Width * dScale) / 2), CInt((m_oLabel.Height - oFrame.Height * dScale) / 2), CInt(oFrame.Width * dScale), CInt(oFrame.Height * dScale))
            Using g As Graphics = m_oLabel.CreateGraphics()
                g.DrawImage(oFrame, oRect)
                If iScanLine >= 0 Then g.DrawLine(Pens.LimeGreen, oRect.Left, oRect.Top + CInt(iScanLine * dScale), oRect.Right, oRect.Top + CInt(iScanLine * dScale))
            End Using
        End Sub

        ' The sensor's frame: 256x320 for a fingerprint scan, 240x320 for a mugshot, 24-bit grey.
        Private Shared Function ReadFrame(ByVal eMode As BitmapMode) As Bitmap
            Dim oFrame As New Bitmap(If(eMode = BitmapMode.MugShot, 240, 256), 320, PixelFormat.Format24bppRgb)
            Dim sFile As String = Environment.GetEnvironmentVariable("MV100_IMAGE")
            Using g As Graphics = Graphics.FromImage(oFrame)
                g.Clear(Color.White)
                If sFile <> "" Then
                    Using oStream As New IO.FileStream(sFile, IO.FileMode.Open, IO.FileAccess.Read), oImage As Image = Image.FromStream(oStream)
                        Dim dScale As Double = Math.Min(oFrame.Width / oImage.Width, oFrame.Height / oImage.Height)
                        g.DrawImage(oImage, CInt((oFrame.Width - oImage.Width * dScale) / 2), CInt((oFrame.Height - oImage.Height * dScale) / 2), CInt(oImage.Width * dScale), CInt(oImage.Height * dScale))
                    End Using
                End If
            End Using
            Dim oData As BitmapData = oFrame.LockBits(New Rectangle(0, 0, oFrame.Width, oFrame.Height), ImageLockMode.ReadWrite, PixelFormat.Format24bppRgb)
            Dim oBytes(oData.Stride * oFrame.Height - 1) As Byte
            Marshal.Copy(oData.Scan0, oBytes, 0, oBytes.Length)
            For y As Integer = 0 To oFrame.Height - 1
                For x As Integer = 0 To oFrame.Width - 1
                    Dim i As Integer = y * oData.Stride + x * 3
                    Dim iGrey As Integer
                    If sFile <> "" Then
                        iGrey = (CInt(oBytes(i)) * 114 + CInt(oBytes(i + 1)) * 587 + CInt(oBytes(i + 2)) * 299) \ 1000
                    Else
                        ' Elliptic spiral ridges: a print-like grey pattern when no image file is named.
                        Dim dx As Double = (x - oFrame.Width / 2) / (oFrame.Width / 2.4)
                        Dim dy As Double = (y - oFrame.Height / 2) / (oFrame.Height / 2.4)
                        Dim r As Double = Math.Sqrt(dx * dx + dy * dy)
                        iGrey = If(r > 1, 255, CInt(128 + 110 * Math.Sin(r * 60 + Math.Atan2(dy, dx))))
                    End If
                    oBytes(i) = CByte(iGrey) : oBytes(i + 1) = CByte(iGrey) : oBytes(i + 2) = CByte(iGrey)
                Next
            Next
            Marshal.Copy(oBytes, 0, oData.Scan0, oBytes.Length)
            oFrame.UnlockBits(oData)
            Return oFrame
        End Function

        ' The device's buttons: arrow keys and Enter, pressed in any window of the program while the
        ' parent form is shown (the device's buttons do not depend on the keyboard focus).
        Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            If m.Msg <> &H100 OrElse m_oParent Is Nothing OrElse Not m_oParent.Visible Then Return False
            Dim aKeys() As Keys = {Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Enter}
            Dim iButton As Integer = Array.IndexOf(aKeys, CType(m.WParam.ToInt32() And &HFFFF, Keys))
            If iButton < 0 Then Return False
            RaiseEvent OnButtonPressed(Me, New ButtonEventArgs(CType(iButton, ButtonDirection)))
            Return True
        End Function
    End Class
End Namespace
