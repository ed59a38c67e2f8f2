Partial Class frmCaptureUI
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents picFront As System.Windows.Forms.PictureBox
    Friend WithEvents lvwRecord As System.Windows.Forms.ListView
    Friend WithEvents colPrompt As System.Windows.Forms.ColumnHeader
    Friend WithEvents colValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnOK As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.picFront = New System.Windows.Forms.PictureBox
        Me.lvwRecord = New System.Windows.Forms.ListView
        Me.colPrompt = New System.Windows.Forms.ColumnHeader
        Me.colValue = New System.Windows.Forms.ColumnHeader
        Me.btnOK = New System.Windows.Forms.Button
        '
        'picFront
        '
        Me.picFront.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picFront.Location = New System.Drawing.Point(70, 6)
        Me.picFront.Size = New System.Drawing.Size(100, 112)
        Me.picFront.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'colPrompt
        '
        Me.colPrompt.Text = "Field"
        Me.colPrompt.Width = 96
        '
        'colValue
        '
        Me.colValue.Text = "Value"
        Me.colValue.Width = 112
        '
        'lvwRecord
        '
        Me.lvwRecord.Columns.Add(Me.colPrompt)
        Me.lvwRecord.Columns.Add(Me.colValue)
        Me.lvwRecord.FullRowSelect = True
        Me.lvwRecord.Location = New System.Drawing.Point(4, 124)
        Me.lvwRecord.Size = New System.Drawing.Size(232, 112)
        Me.lvwRecord.View = System.Windows.Forms.View.Details
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(88, 242)
        Me.btnOK.Size = New System.Drawing.Size(64, 24)
        Me.btnOK.Text = "OK"
        '
        'frmCaptureUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(240, 272)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.Add(Me.picFront)
        Me.Controls.Add(Me.lvwRecord)
        Me.Controls.Add(Me.btnOK)
        Me.Text = "Search Hit"

    End Sub

End Class
