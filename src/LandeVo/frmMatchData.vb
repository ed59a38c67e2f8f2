''' <summary>
''' Collects exactly one identifier for a match submission from three text boxes and hands it back
''' to the caller as a key/value pair. The caller calls Display, which shows the form modally. The
''' OK and Cancel handlers, reached from buttons or menu items, set the shared fields m_sMatchKey,
''' m_sMatchValue and m_bOK and then close the form, after which Display copies those fields out to
''' its ByRef arguments. OK checks each filled box for length and checks every character for an
''' ASCII letter or digit. Only a single, fully valid entry sets m_bOK to True.
''' </summary>
Public Class frmMatchData

 ' +----------------------------------------------------------------------------+
 ' | MODULE DEPENDANCIES                                                        |
 ' +----------------------------------------------------------------------------+
 ' | None.                                                                      |
 ' +----------------------------------------------------------------------------+

  ' +--------------------------------------------------------------------------+
  ' | PRIVATE MEMBERS                                                          |
  ' +--------------------------------------------------------------------------+
  Dim m_sMatchKey As String = ""
  ''' <summary>
  ''' Holds the trimmed text of the box checked last; it is assigned before the checks run, so a
  ''' rejected entry can stay here while the form remains open.
  ''' </summary>
  Dim m_sMatchValue As String = ""
  ''' <summary>
  ''' Set True only on the OK path that passes every check; Cancel sets it False.
  ''' </summary>
  Dim m_bOK As Boolean
  ' +--------------------------------------------------------------------------+
  ' | PRIVATE MEMBERS                                                          |
  ' +--------------------------------------------------------------------------+

  ' +--------------------------------------------------------------------------+
  ' | PUBLIC MEMBERS                                                           |
  ' +--------------------------------------------------------------------------+
  Dim m_sLastError As String = ""
  ' +--------------------------------------------------------------------------+
  ' | PUBLIC MEMBERS                                                           |
  ' +--------------------------------------------------------------------------+

  ' +----------------------------------------------------------------------------+
  ' | PROCEDURE ID:                                                              |
  ' |   MODULE ID: frmMatchData                                       Leave Blank|
  ' |   PROC   ID: Display                                                       |
  ' +----------------------------------------------------------------------------+
  ' | DESCRIPTION: Show the form.                                                |
  ' +----------------------------------------------------------------------------+
  ' | PARAMETERS:                                                                |
  ' +----------------------------------------------------------------------------+
  ' | RETURNS:                                                                   |
  ' +----------------------------------------------------------------------------+
  Public Function Display(ByRef sMatchKey As String, ByRef sMatchValue As String) As Boolean

    ' ShowDialog blocks until an OK or Cancel handler calls Close, so the fields read below are
    ' already final.
    ShowDialog()

    ' The key and value are copied out even when the user cancelled, so callers should test the
    ' return value before using them.
    sMatchKey = m_sMatchKey
    sMatchValue = m_sMatchValue
    Display = m_bOK

  End Function


  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    m_bOK = False
    Me.Close()
  End Sub

  Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

    ' +----------------------------------------------------------------------------+
    ' | PROCEDURE ID:                                                              |
    ' |   MODULE ID: frmMatchData                                        gui       |
    ' |   PROC   ID: btnOK_Click                                                   |
    ' +----------------------------------------------------------------------------+
    ' | DESCRIPTION: Call this function when this control is clicked.              |
    ' +----------------------------------------------------------------------------+
    ' | PARAMETERS:                                                                |
    ' +----------------------------------------------------------------------------+
    ' | RETURNS:                                                                   |
    ' +----------------------------------------------------------------------------+

    On Error GoTo ErrorHandler

    Dim i As Integer
    Dim bEntered As Boolean
    Dim nLen As Integer

    ' Tracks whether an earlier box was filled, so a second filled box is rejected; boxes are
    ' examined in the order SID, DOC, FBI.
    bEntered = False
    'SID
    If Trim(txtSID.Text).Length > 0 Then
      m_sMatchValue = Trim(txtSID.Text)
      m_sMatchKey = "SID"
      bEntered = True
      ' Example: " ab12 " trims to "ab12", which has length 4, inside 3 to 10, so it goes on to
      ' the character check.
      If m_sMatchValue.Length < 3 Or m_sMatchValue.Length > 10 Then
        ' SID 3-10 characters.
        MsgBox("Invalid SID entered.", MsgBoxStyle.OkOnly, Me.Text)
        Exit Sub
      End If
      ' Mid is 1-based, so i runs from 1 to the length to visit every character.
      nLen = Len(m_sMatchValue)
      For i = 1 To nLen
        If Not IsAlphNumericChar(Mid(m_sMatchValue, i, 1)) Then
          MsgBox("Invalid SID entered.", MsgBoxStyle.OkOnly, Me.Text)
          Exit Sub
        End If
      Next i
    End If

    If Trim(txtDOC.Text).Length > 0 Then
      ' Reached only if SID was also filled; the form stays open so the user can clear one of the
      ' boxes.
      If bEntered Then
        MsgBox("Two values are filled in.  Only value can be filled in.", MsgBoxStyle.OkOnly, Me.Text)
        Exit Sub
      Else
        m_sMatchValue = Trim(txtDOC.Text)
        m_sMatchKey = "DOC"
        bEntered = True
        ' Requires exactly six characters, so "12345" (5) and "1234567" (7) are both rejected.
        If m_sMatchValue.Length < 6 Or m_sMatchValue.Length > 6 Then
          MsgBox("Invalid DC Number entered.", MsgBoxStyle.OkOnly, Me.Text)
          Exit Sub
        End If
      End If
      ' Reached only through the Else branch, because the two-values branch exits first.
      nLen = Len(m_sMatchValue)
      For i = 1 To nLen
        If Not IsAlphNumericChar(Mid(m_sMatchValue, i, 1)) Then
          MsgBox("Invalid DC Number entered.", MsgBoxStyle.OkOnly, Me.Text)
          Exit Sub
        End If
      Next i
    End If
   
    If Trim(txtFBI.Text).Length > 0 Then
      If bEntered Then
        MsgBox("Two values are filled in.  Only value can be filled in.", MsgBoxStyle.OkOnly, Me.Text)
        Exit Sub
      Else
        m_sMatchValue = Trim(txtFBI.Text)
        m_sMatchKey = "FBI"
        bEntered =True
        ' Example: "ABCDE12345" has 10 characters and is rejected, while "A1" passes on to the
        ' character check.
        If m_sMatchValue.Length < 1 Or m_sMatchValue.Length > 9 Then
          MsgBox("Invalid FBI Number entered.", MsgBoxStyle.OkOnly, Me.Text)
          Exit Sub
        End If
      End If
      nLen = Len(m_sMatchValue)
      For i = 1 To nLen
        If Not IsAlphNumericChar(Mid(m_sMatchValue, i, 1)) Then
          MsgBox("Invalid FBI Number entered.", MsgBoxStyle.OkOnly, Me.Text)
          Exit Sub
        End If
      Next i
    End If

    ' With all three boxes blank no key was chosen, so the submission is refused and m_bOK keeps
    ' its current value.
    If bEntered = False Then
      MsgBox("You must fill in one of the value to do a Match submission.", MsgBoxStyle.OkOnly, Me.Text)
      Exit Sub
    End If

    ' The only success point: the key and value now describe exactly one validated box.
    m_bOK = True
    Me.Close()

    Exit Sub
' A runtime error during the checks shows its number and description, then leaves the form open
' without changing m_bOK.
ErrorHandler:
    MsgBox("Error (" & Me.Name & ".WriteFile): " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)
  End Sub

  ''' <summary>
  ''' Compares ASCII codes, where 65 to 90 are A to Z and 97 to 122 are a to z, so accented and
  ''' other non-ASCII letters fail.
  ''' </summary>
  Private Function IsAlphaChar(ByVal sChar As String) As Boolean
    IsAlphaChar = ( Asc(sChar) >= 65 And Asc(sChar) <= 90 ) Or _
                  ( Asc(sChar) >= 97 And Asc(sChar) <= 122 )
  End Function

  Private Function IsNumericChar(ByVal sChar As String) As Boolean
    ' Codes 48 to 57 are the digits 0 to 9.
    IsNumericChar = ( Asc(sChar) >= 48 And Asc(sChar) <= 57 )
  End Function

  ''' <summary>
  ''' Called once per character by the OK handler; a single character that fails both tests rejects
  ''' the whole value.
  ''' </summary>
  Private Function IsAlphNumericChar(ByVal sChar As String) As Boolean
    IsAlphNumericChar = IsAlphaChar(sChar) Or IsNumericChar(sChar)
  End Function


 
  ''' <summary>
  ''' The menu items reuse the button handlers, so both paths set m_bOK the same way.
  ''' </summary>
  Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
    btnCancel_Click(sender, e)
  End Sub

  Private Sub mnuOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOK.Click
    btnOK_Click(sender, e)
  End Sub
End Class
