' Lets a user change their password on a mobile form by checking the old password against the
' database and then storing the new one. clsElviZo holds connection settings, copies them onto a
' new frmPassword and shows it modally; Display2 hands the exchange to frmPassword2 instead. On
' load, frmPassword turns the input panel on, stacks its controls and pre-fills the user name. OK
' first checks the new and confirm entries, then calls UserPasswordVerify with the old password,
' then UserPasswordUpdateByName with the new one, logs the change and closes. Closing puts the
' input panel back the way it was found.
Option Strict Off
Option Explicit On
Imports Microsoft.WindowsCE.Forms
Public Class clsElviZo
    'local variable(s) to hold property value(s)
    Private m_sCommURL As String = "" 'local copy
    Private m_sSQLServer As String = "" 'local copy
    Private m_sDSN As String = "" 'local copy
    Private m_sDBUserName As String = "" 'local copy
    Private m_sDBPassword As String = "" 'local copy
    Private m_sSite As String = "" 'local copy
    Private m_sUserName As String = "" 'local copy
    Private m_sAppType As String = ""

    Public Property CommURL() As String
        Get
            CommURL = m_sCommURL
        End Get
        Set(ByVal Value As String)
            m_sCommURL = Value
        End Set
    End Property

    Public Property SQLServer() As String
        Get
            SQLServer = m_sSQLServer
        End Get
        Set(ByVal Value As String)
            m_sSQLServer = Value
        End Set
    End Property

    Public Property DSN() As String
        Get
            DSN = m_sDSN
        End Get
        Set(ByVal Value As String)
            m_sDSN = Value
        End Set
    End Property

    Public Property DBUserName() As String
        Get
            DBUserName = m_sDBUserName
        End Get
        Set(ByVal Value As String)
            m_sDBUserName = Value
        End Set
    End Property

    Public Property DBPassword() As String
        Get
            DBPassword = m_sDBPassword
        End Get
        Set(ByVal Value As String)
            m_sDBPassword = Value
        End Set
    End Property

    Public Property Site() As String
        Get
            Site = m_sSite
        End Get
        Set(ByVal Value As String)
            m_sSite = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = m_sUserName
        End Get
        Set(ByVal Value As String)
            m_sUserName = Value
        End Set
    End Property

    Public Property AppType() As String
        Get
            AppType = m_sAppType
        End Get
        Set(ByVal Value As String)
            m_sAppType = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies every setting onto a fresh frmPassword, because that form reads them in its Load and
    ''' OK handlers. The call blocks until the form closes, since frmPassword.Display uses
    ''' ShowDialog.
    ''' </summary>
    Sub Display()
        Dim pForm As frmPassword

        pForm = New frmPassword
        pForm.CommURL = m_sCommURL
        pForm.SQLServer = m_sSQLServer
        pForm.DSN = m_sDSN
        pForm.DBUserName = m_sDBUserName
        pForm.DBPassword = m_sDBPassword
        pForm.Site = m_sSite
        pForm.UserName = m_sUserName
        pForm.AppType = m_sAppType

        pForm.Display()
    End Sub

    ''' <summary>
    ''' Returns whatever frmPassword2.Display returns. The two password arguments are ByRef, so any
    ''' value that form assigns to them reaches the caller.
    ''' </summary>
    Function Display2(ByVal sUserName As String, ByRef sOldPassword As String, ByRef sNewPassword As String) As Boolean
        Dim pForm As frmPassword2

        pForm = New frmPassword2
        Display2 = pForm.Display(sUserName, sOldPassword, sNewPassword)
    End Function
End Class
Public Class frmPassword
    ''' <summary>
    ''' Filled through the properties by clsElviZo.Display before the form is shown; btnOK_Click and
    ''' VerifyUser pass them on to the service calls.
    ''' </summary>
    Private m_sCommURL As String
    Private m_sSQLServer As String
    Private m_sDSN As String
    Private m_sDBUserName As String
    Private m_sDBPassword As String
    Private m_sSite As String
    Private m_sUserName As String
    Private m_sPassword As String
    Private m_sAppType As String
    ''' <summary>
    ''' Set by VerifyUser when the verify call fails or raises an error, then shown by btnOK_Click.
    ''' </summary>
    Private m_sLastError As String
    ''' <summary>
    ''' Input panel state as it was before Load, so Closing can put it back.
    ''' </summary>
    Private m_bInputPanelEnabled As Boolean

    ''' <summary>
    ''' Counts mismatched confirmations and rejected old passwords only; empty entries and service
    ''' errors are not counted. Once it reaches 3, OK does nothing and only Cancel closes the form.
    ''' </summary>
    Private m_iFailures As Integer = 0

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Property CommURL() As String
        Get
            CommURL = m_sCommURL
        End Get
        Set(ByVal Value As String)
            m_sCommURL = Value
        End Set
    End Property

    Public Property SQLServer() As String
        Get
            SQLServer = m_sSQLServer
        End Get
        Set(ByVal Value As String)
            m_sSQLServer = Value
        End Set
    End Property

    Public Property DSN() As String
        Get
            DSN = m_sDSN
        End Get
        Set(ByVal Value As String)
            m_sDSN = Value
        End Set
    End Property

    Public Property DBUserName() As String
        Get
            DBUserName = m_sDBUserName
        End Get
        Set(ByVal Value As String)
            m_sDBUserName = Value
        End Set
    End Property

    Public Property DBPassword() As String
        Get
            DBPassword = m_sDBPassword
        End Get
        Set(ByVal Value As String)
            m_sDBPassword = Value
        End Set
    End Property

    Public Property Site() As String
        Get
            Site = m_sSite
        End Get
        Set(ByVal Value As String)
            m_sSite = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = m_sUserName
        End Get
        Set(ByVal Value As String)
            m_sUserName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Password = m_sPassword
        End Get
        Set(ByVal Value As String)
            m_sPassword = Value
        End Set
    End Property

    Public Property AppType() As String
        Get
            AppType = m_sAppType
        End Get
        Set(ByVal Value As String)
            m_sAppType = Value
        End Set
    End Property

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Public Sub Display()
        Me.ShowDialog()
    End Sub

    Private Sub frmPassword_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Saved before it is forced on, so frmPassword_Closing can restore it.
        m_bInputPanelEnabled = InputPanel1.Enabled
        InputPanel1.Enabled = True

        PlaceControls()
        FillForm()
    End Sub

    ''' <summary>
    ''' Stacks the four text boxes in one column from the top of the working area, with 8-pixel
    ''' gaps. Each label takes its box's top, and both buttons share a row. For example, with lTop 0
    ''' and boxes 20 high, the tops are 8, 36, 64 and 92, and the buttons sit at 120. Of the four
    ''' dimensions, only lTop is read afterwards.
    ''' </summary>
    Private Sub PlaceControls()
        Dim pDisplay As MUGPDADisplayForm.clsMUGPDADisplayForm
        Dim lTop As Long, lLeft As Long, lWidth As Long, lHeight As Long

        pDisplay = New MUGPDADisplayForm.clsMUGPDADisplayForm
        pDisplay.GetWorkingDimensions(Me, lTop, lLeft, lHeight, lWidth, InputPanel1)


        txtUserName.Top = lTop + 8
        lblUserName.Top = txtUserName.Top

        txtOldPassword.Top = txtUserName.Top + txtUserName.Height + 8
        lblOldPassword.Top = txtOldPassword.Top

        txtNewPassword.Top = txtOldPassword.Top + txtOldPassword.Height + 8
        lblNewPassword.Top = txtNewPassword.Top

        txtConfirmPassword.Top = txtNewPassword.Top + txtNewPassword.Height + 8
        lblConfirmPassword.Top = txtConfirmPassword.Top

        btnCancel.Top = txtConfirmPassword.Top + txtConfirmPassword.Height + 8
        btnOK.Top = btnCancel.Top

        ' Lets pending window messages, such as repaints from the moves, run before FillForm.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Only the user name is pre-filled; the three password boxes always start blank, even if the
    ''' form is reused.
    ''' </summary>
    Private Sub FillForm()
        txtUserName.Text = m_sUserName
        txtOldPassword.Text = ""
        txtNewPassword.Text = ""
        txtConfirmPassword.Text = ""
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim sError As String
        Dim bVerified As Boolean
        Dim lRet As Integer, pParams As Collection, pParam As MUGPDACommXML.clsCommDBParam
        Dim pComm As MUGPDACommXML.clsMUGPDACommXML

        ' Any runtime error below jumps to the message at the end; the form stays open and the
        ' counter is unchanged.
        On Error GoTo ErrorHandler

        If (m_iFailures < 3) Then
            'Make sure the New Password and the Confirm Password match.
            If (txtNewPassword.Text <> txtConfirmPassword.Text) Then
                sError = "The new passwords do not match. Please retype them."
                MsgBox(sError, , Me.Text)
                txtConfirmPassword.Focus()
                m_iFailures = m_iFailures + 1
                Exit Sub
            End If

            'Make sure we have something in the New Password and the Confirm Password
            If Len(txtNewPassword.Text) = 0 Or Len(txtConfirmPassword.Text) = 0 Then
                sError = "You must enter and confirm the new password."
                MsgBox(sError, , Me.Text)
                txtNewPassword.Focus()
                Exit Sub
            End If

            'Verify the username and the old password
            lRet = VerifyUser(bVerified)
            ' A nonzero result means the service call failed, not that the credentials were
            ' wrong. The attempt counter is left unchanged.
            If (lRet <> 0) Then
                MsgBox(m_sLastError, , Me.Text)
                Exit Sub
            End If
            ' A completed call that did not match: the old password box is cleared so it must be
            ' retyped, and the attempt counts toward the limit of three.
            If bVerified = False Then
                'Wrong username and/or old password
                txtOldPassword.Text = ""
                m_iFailures = m_iFailures + 1
                sError = "Please verify Username and Old Password"
                MsgBox(sError, , Me.Text)
                Exit Sub
            End If

            'Make the call to UserPasswordUpdateByName.
            pParams = New Collection

            ' Same location, user and position layout as in VerifyUser, but the third value is the
            ' new password.
            pParam = New MUGPDACommXML.clsCommDBParam("LocationCode", 1, False, m_sSite, Nothing, False)
            pParams.Add(pParam)

            pParam = New MUGPDACommXML.clsCommDBParam("UserName", 2, False, txtUserName.Text, Nothing, False)
            pParams.Add(pParam)

            pParam = New MUGPDACommXML.clsCommDBParam("Password", 3, False, txtNewPassword.Text, Nothing, False)
            pParams.Add(pParam)

            pComm = New MUGPDACommXML.clsMUGPDACommXML
            With pComm
                .CommURL = m_sCommURL
                .SQLServer = m_sSQLServer
                .DSN = m_sDSN
                .DBUserName = m_sDBUserName
                .DBPassword = m_sDBPassword

                ' A nonzero result means the call failed. The form then stays open, the message
                ' comes from pComm.LastError, and nothing is logged.
                lRet = .ExecuteProcedure("UserPasswordUpdateByName", False, True, MUGPDACommXML.return_type.MUXML_LONG, pParams)
            End With

            If (lRet <> 0) Then
                MsgBox(pComm.LastError, , Me.Text)
                Exit Sub
            End If

            ' Logged under the user name the form was given, not the text typed in txtUserName.
            LogAction(m_sCommURL, m_sSQLServer, m_sDSN, m_sDBUserName, m_sDBPassword, m_sSite, m_sUserName, "PasswordChange", sError)

            ' Closing raises frmPassword_Closing, which restores the input panel state.
            Me.Close()
        End If

        Exit Sub

ErrorHandler:
        MsgBox("frmPassword.btnOK_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.Exclamation, Me.Text)

    End Sub

    ''' <summary>
    ''' Returns 0 whenever the verify call completes, whether or not the password matched, and
    ''' reports the match through bVerified. It returns 1 when the call fails or raises an error,
    ''' with m_sLastError set, so btnOK_Click can tell a service failure from wrong credentials.
    ''' </summary>
    Private Function VerifyUser(ByRef bVerified As Boolean) As Integer
        On Error GoTo ErrorHandler

        Dim pComm As MUGPDACommXML.clsMUGPDACommXML
        Dim pParams As Collection, pParam As MUGPDACommXML.clsCommDBParam
        Dim iRet As Integer

        ' Failure defaults are set first, so any early exit, including the error handler, reports
        ' an incomplete call and an unverified user.
        VerifyUser = 1
        bVerified = False

        pParams = New Collection

        pParam = New MUGPDACommXML.clsCommDBParam("LocationCode", 1, False, m_sSite, Nothing, False)
        pParams.Add(pParam)

        pParam = New MUGPDACommXML.clsCommDBParam("UserName", 2, False, txtUserName.Text, Nothing, False)
        pParams.Add(pParam)

        pParam = New MUGPDACommXML.clsCommDBParam("Password", 3, False, txtOldPassword.Text, Nothing, False)
        pParams.Add(pParam)

        pComm = New MUGPDACommXML.clsMUGPDACommXML
        With pComm
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword

            iRet = .ExecuteProcedure("UserPasswordVerify", False, True, MUGPDACommXML.return_type.MUXML_LONG, pParams)
        End With
        If iRet <> 0 Then
            m_sLastError = pComm.LastError()
            Exit Function
        End If

        ' The procedure's return value counts as a match only when it equals "0". For example, "0"
        ' sets bVerified, while "1" or any other value leaves it False and still returns 0.
        Select Case String.Compare(pComm.ReturnValue, "0")
            Case 0
                'Success
                bVerified = True
            Case Else
                'Wrong username and/or password
        End Select


        VerifyUser = 0
        Exit Function

ErrorHandler:
        m_sLastError = "frmPassword.VerifyUser: " & Err.Number & " - " & Err.Description

        Exit Function
    End Function

    ''' <summary>
    ''' Runs on every close, whether from Cancel or a successful OK, and restores the input panel
    ''' state saved in Load.
    ''' </summary>
    Private Sub frmPassword_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        InputPanel1.Enabled = m_bInputPanelEnabled
    End Sub

End Class
