''' <summary>
''' Shows a record. With FingerLookupEx set, Display shows a fingerprint search hit: its
''' FingerLookupExCount prompts (FingerLookupExFields) with their values (FingerLookupExValues)
''' and its front image (FingerLookupExFrontImageByteArray, an image file's bytes, shown when
''' FingerLookupExFrontImageLength is above 0).
''' </summary>
Public Class clsMUGPDACaptureUI

    Private m_bLocal As Boolean = False
    Private m_bFPSearchHit As Boolean = False
    Private m_bFingerLookup As Boolean = False
    ''' <summary>
    ''' The only flag Display reads before building the form: while it is False, Display returns at
    ''' once and shows nothing.
    ''' </summary>
    Private m_bFingerLookupEx As Boolean = False
    ''' <summary>
    ''' The number of rows Display adds; both string arrays must hold at least this many entries,
    ''' since Display indexes them from 0 to Count - 1 without checking their lengths.
    ''' </summary>
    Private m_iFingerLookupExCount As Integer = 0
    Private m_sFingerLookupExFields() As String
    Private m_sFingerLookupExValues() As String
    ''' <summary>
    ''' Display tests only this length, not the array, before decoding the image; with 0 or less the
    ''' picture box stays empty.
    ''' </summary>
    Private m_lFingerLookupExFrontImageLength As Long = 0
    Private m_oFingerLookupExFrontImageByteArray() As Byte

    Public Property Local() As Boolean
        Get
            Local = m_bLocal
        End Get
        Set(ByVal Value As Boolean)
            m_bLocal = Value
        End Set
    End Property

    Public Property FPSearchHit() As Boolean
        Get
            FPSearchHit = m_bFPSearchHit
        End Get
        Set(ByVal Value As Boolean)
            m_bFPSearchHit = Value
        End Set
    End Property

    Public Property FingerLookup() As Boolean
        Get
            FingerLookup = m_bFingerLookup
        End Get
        Set(ByVal Value As Boolean)
            m_bFingerLookup = Value
        End Set
    End Property

    Public Property FingerLookupEx() As Boolean
        Get
            FingerLookupEx = m_bFingerLookupEx
        End Get
        Set(ByVal Value As Boolean)
            m_bFingerLookupEx = Value
        End Set
    End Property

    Public Property FingerLookupExCount() As Integer
        Get
            FingerLookupExCount = m_iFingerLookupExCount
        End Get
        Set(ByVal Value As Integer)
            m_iFingerLookupExCount = Value
        End Set
    End Property

    Public Property FingerLookupExFields() As String()
        Get
            FingerLookupExFields = m_sFingerLookupExFields
        End Get
        Set(ByVal Value As String())
            m_sFingerLookupExFields = Value
        End Set
    End Property

    Public Property FingerLookupExValues() As String()
        Get
            FingerLookupExValues = m_sFingerLookupExValues
        End Get
        Set(ByVal Value As String())
            m_sFingerLookupExValues = Value
        End Set
    End Property

    Public Property FingerLookupExFrontImageLength() As Long
        Get
            FingerLookupExFrontImageLength = m_lFingerLookupExFrontImageLength
        End Get
        Set(ByVal Value As Long)
            m_lFingerLookupExFrontImageLength = Value
        End Set
    End Property

    Public Property FingerLookupExFrontImageByteArray() As Byte()
        Get
            FingerLookupExFrontImageByteArray = m_oFingerLookupExFrontImageByteArray
        End Get
        Set(ByVal Value As Byte())
            m_oFingerLookupExFrontImageByteArray = Value
        End Set
    End Property

    ''' <summary>
    ''' Shows the search hit modally until OK. Does nothing unless FingerLookupEx is set.
    ''' </summary>
    Public Sub Display()
        Dim oForm As frmCaptureUI
        Dim i As Integer
        If m_bFingerLookupEx = False Then Exit Sub
        oForm = New frmCaptureUI
        ' With a count of 3, rows 0, 1 and 2 are added; with 0 or less the loop body never runs
        ' and the list stays empty.
        For i = 0 To m_iFingerLookupExCount - 1
            ' Each row pairs a prompt with the value at the same index: the prompt fills the first
            ' column, the value the second.
            oForm.lvwRecord.Items.Add(New ListViewItem(New String() _
                    {m_sFingerLookupExFields(i), m_sFingerLookupExValues(i)}))
        Next
        If m_lFingerLookupExFrontImageLength > 0 Then
            ' Bitmap decodes the bytes as a whole image file, so the array must hold a complete
            ' encoded image, not bare pixels.
            oForm.picFront.Image = New System.Drawing.Bitmap( _
                    New System.IO.MemoryStream(m_oFingerLookupExFrontImageByteArray))
        End If
        ' ShowDialog blocks the caller until the form closes; the OK button sets DialogResult,
        ' which ends the dialog.
        oForm.ShowDialog()
        ' Disposing after the modal call frees the form's window and its controls.
        oForm.Dispose()
    End Sub

End Class
