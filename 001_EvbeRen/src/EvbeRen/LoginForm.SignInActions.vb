' Handles the sign-in screen's actions: the main login button, the captcha and OTP steps, account
' creation and the help links. Each sign-in path locks its controls and calls TokenWatcher_Init.
' It then calls SAPI.API_RequestToken4 with the typed credentials, plus a captcha code or OTP
' where used. On status 0 it runs CheckHardwarePackage, sets CloseFlag and closes with
' DialogResult OK; any other status goes to LoginFailHandle. The login button stores UID and PWD
' before Login or Login_Captcha run, and CheckHardwarePackage reads them together with
' LoginRegByeOPENID and KeycloakR to choose the auth type for its privilege calls.
Imports System.Web
Imports weldeBex
Imports weldeBex.ServerAPI
Imports weldeBex.ServerAPI_AAA
Imports iHate_MDM_WebBrowser

Namespace EvbeRen
Partial Class LoginForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read by CheckHardwarePackage, which sends its access token with the openid auth type when
    ''' LoginRegByeOPENID is set.
    ''' </summary>
    Private KeycloakR As LoginWebView.KeyCloak_OpenIDLogin_Return

    ''' <summary>
    ''' Runs when the login button is clicked; the button stays disabled for the whole call and is
    ''' re-enabled at the end, even after a swallowed exception. Order of checks: an empty ID always
    ''' stops with a message. An empty password or an empty captcha code still goes to Login_Captcha
    ''' when the captcha box is shown, so the server reports the failure. Only a fully filled form
    ''' without a captcha goes through Login.
    ''' </summary>
    Private Sub Button_Login_Action() Handles Button_Login.Click
        Button_Login.Enabled = False
        PF.debugLog2("LoginForm", "Button Login!", PublicFunction.LogLevel.Info)
        PF.Clear_ErrEmpty_RegkeyServiceGatewayURL()

        If PF.IsPrivateClient Then
            ' For a private client whose gateway URL is typed by the user, the typed value is
            ' kept, and the stored gateway URL is blanked unless the user asked to remember it.
            If PF.GetPrivateClientSG_Url_InputByUser() Then
                PF.PrivateClientUserInputSG_Url = TextBox_InputSG_SGurl.Text
                If PF.Get_SG_URL_Rem = False Then
                    PF.RegkeyServiceGatewayURL = ""
                End If
            End If
        End If

        If PF.IsPrivateClient Then
            PF.NATT_LoginMode = PublicFunction.NATT_Login_Mode.PrivateClient
        Else
            PF.NATT_LoginMode = PublicFunction.NATT_Login_Mode.PublicClient
        End If

        Try
            If TextBox_ID.Text.Trim = "" Then
                MsgBox(PF.GetWording("FormLogin_msg_Loginfail_IDandPW", True), , Me.Text)

            ElseIf TextBox_Password.Text.Trim = "" Then
                If TextBox_LoginCaptcha.Visible Then
                    Call Login_Captcha()
                Else
                    MsgBox(PF.GetWording("FormLogin_msg_Loginfail_IDandPW", True), , Me.Text)
                End If

            ElseIf TextBox_LoginCaptcha.Visible AndAlso String.IsNullOrEmpty(TextBox_LoginCaptcha.Text.Trim) Then
                Call Login_Captcha()
                ' The password is cleared after each captcha attempt, so after a failed attempt it
                ' must be typed again.
                TextBox_Password.Text = ""
            Else

                ' Stored here because CheckHardwarePackage's privilege calls read UID and PWD
                ' rather than the text boxes.
                UID = TextBox_ID.Text.Trim
                PWD = TextBox_Password.Text.Trim

                If TextBox_LoginCaptcha.Visible Then
                    Call Login_Captcha()
                    TextBox_Password.Text = ""
                Else

                    ' A public client always starts a plain login with the stored gateway URL
                    ' blanked.
                    If PF.IsPrivateClient = False Then
                        PF.RegkeyServiceGatewayURL = ""
                    End If

                    ' UserOPLogin=True marks the request as user-initiated, which turns on the
                    ' GA_SendEvent calls in Login and ActionAfterLoginOK.
                    Call Login(False, True)
                End If

            End If
        Catch ex As Exception

        End Try
        ' The login mode is set to match the client type a second time, but only when SAPI reports
        ' a connection after the attempt.
        If SAPI.IsConnected Then
            If PF.IsPrivateClient Then
                PF.NATT_LoginMode = PublicFunction.NATT_Login_Mode.PrivateClient
            Else
                PF.NATT_LoginMode = PublicFunction.NATT_Login_Mode.PublicClient
            End If
        End If
        Button_Login.Enabled = True
    End Sub

    ''' <summary>
    ''' Sign-in with the captcha shown on the main login panel. All inputs are locked and the wait
    ''' cursor shown during the request. They are restored at the end whatever the outcome, and on
    ''' success they are restored before the form closes.
    ''' </summary>
    Private Sub Login_Captcha()
        Me.Cursor = Cursors.WaitCursor
        Button_Login.Enabled = False
        TextBox_ID.Enabled = False
        TextBox_Password.Enabled = False
        TextBox_LoginCaptcha.Enabled = False
        Dim c1 As System.Collections.Specialized.NameValueCollection = Nothing
        Try
            ' When set, the captcha picture's Tag is read as a NameValueCollection holding the
            ' captcha data for this request.
            If PictureBox_LoginCaptcha.Tag IsNot Nothing Then
                c1 = PictureBox_LoginCaptcha.Tag
            End If
        Catch ex As Exception

        End Try

        Try
            'for mpssoesbilogin to check is from Panel
            SAPI.isFromPanel = True
            Dim tmpCaptchaURL_B As String = ""
            Try
                ' When c1 is Nothing the indexer throws and the catch leaves tmpCaptchaURL_B
                ' empty, so a missing Tag falls back to the three-argument request.
                tmpCaptchaURL_B = c1("CaptchaURL_B")
            Catch ex As Exception

            End Try

            TokenWatcher_Init()
            ' A non-empty CaptchaURL_B is passed as a fourth argument; otherwise only ID, password
            ' and code are sent.
            If String.IsNullOrEmpty(tmpCaptchaURL_B) Then
                RTR = SAPI.API_RequestToken4(TextBox_ID.Text.Trim, TextBox_Password.Text.Trim, TextBox_LoginCaptcha.Text)
            Else
                If Not String.IsNullOrEmpty(tmpCaptchaURL_B) Then
                    RTR = SAPI.API_RequestToken4(TextBox_ID.Text.Trim, TextBox_Password.Text.Trim, TextBox_LoginCaptcha.Text, tmpCaptchaURL_B)
                End If
            End If
            If RTR.RequestToken_Status = 0 Then
                CloseFlag = True
                CheckHardwarePackage(True)

                TextBox_LoginCaptcha.Enabled = True
                Button_Login.Enabled = True
                TextBox_ID.Enabled = True
                TextBox_Password.Enabled = True
                Me.Cursor = Cursors.Default

                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                ' Only the two captcha-error statuses get the extra captcha message before the
                ' common failure handling.
                If RTR.RequestToken_Status = weldeBex.ServerAPI_AAA.RequestTokenStatus._request_token_error_from_server__case3_captcha OrElse RTR.RequestToken_Status = weldeBex.ServerAPI_AAA.RequestTokenStatus._request_token_error_from_server__case4_captcha Then
                    MsgBox(PF.GetWording("pcclient_captcha_error", True), , Me.Text)
                End If

                Call LoginFailHandle(RTR)
            End If
        Catch ex As Exception
            PF.debugLog2("LoginForm", "login captcha error:" + ex.Message, PublicFunction.LogLevel.Error2)
            ' An exception is turned into the exception status so LoginFailHandle still reports a
            ' failure.
            RTR.RequestToken_Status = weldeBex.ServerAPI_AAA.RequestTokenStatus._request_token_exception
            Call LoginFailHandle(RTR)
        End Try
        TextBox_LoginCaptcha.Enabled = True
        Button_Login.Enabled = True
        TextBox_ID.Enabled = True
        TextBox_Password.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Runs the post-sign-in package step for public clients. It returns False at once for a
    ''' private client, and True at once when GetHardWarePackageChecked shows the check already
    ''' passed. It only contacts the server when UserOpLogin is True and
    ''' SAPI.API_isHasprivilegeEnabled is True; otherwise it returns True. The API_hasprivilege code
    ''' then picks the path: 0, 224 or 277 open FormPackageAdd, and 250 or 275 mark the check done
    ''' without a dialog. Any other code leaves the flag unset, so a later sign-in asks again.
    ''' </summary>
    Private Function CheckHardwarePackage(UserOpLogin As Boolean) As Boolean
        If PF.IsPrivateClient Then
            Return False
        End If

        If PF.GetHardWarePackageChecked Then
            PF.debugLog2("LoginForm", "CheckHardwarePackage Had Check pass it !", PublicFunction.LogLevel.Info)
            Return True
        End If

        If UserOpLogin Then
            If SAPI.API_isHasprivilegeEnabled Then
                PF.debugLog2("LoginForm", "CheckHardwarePackage  isHasprivilegeEnabled True!", PublicFunction.LogLevel.Info)
            Else
                PF.debugLog2("LoginForm", "CheckHardwarePackage  isHasprivilegeEnabled false!", PublicFunction.LogLevel.Info)
                Return True
            End If
        Else
            Return True
        End If

        Dim Hasprivilege_ExeErrCode As Integer = -999
        ' With openid sign-in, the access token from KeycloakR is sent with the openid auth type;
        ' otherwise UID and PWD are sent with the normal auth type.
        If LoginRegByeOPENID Then
            Hasprivilege_ExeErrCode = SAPI.API_hasprivilege(UID, PWD, RestMember_authType_Type.openid_openId_authType, Url_keycloak, KeycloakR.ToeknInfo.access_token, "", "", "")
        Else
            Hasprivilege_ExeErrCode = SAPI.API_hasprivilege(UID, PWD, RestMember_authType_Type.normal_authType, "", "", "", "", "")
        End If

        If Hasprivilege_ExeErrCode = 0 Or Hasprivilege_ExeErrCode = 224 Or Hasprivilege_ExeErrCode = 277 Then

            Dim FL As New FormPackageAdd
            FL.PF = PF
            FL.UID = UID
            ' The dialog receives the raw code, e.g. 224; code 0 is replaced by "Unlimited" when
            ' SAPI reports an unlimited package.
            FL.PackageAddStatus = Hasprivilege_ExeErrCode

            If SAPI.IsNowPackageUnlimited AndAlso Hasprivilege_ExeErrCode = "0" Then
                FL.PackageAddStatus = "Unlimited"
            End If

            ' Only a Yes answer requests the package; any other dialog result leaves
            ' GetHardWarePackageChecked unset.
            If FL.ShowDialog() = Windows.Forms.DialogResult.Yes Then
                Dim tmpAccumulatePrivilege_ExeErrCode As Integer = -999
                If LoginRegByeOPENID Then
                    tmpAccumulatePrivilege_ExeErrCode = SAPI.API_AccumulatePrivilege(UID, PWD, RestMember_authType_Type.openid_openId_authType, Url_keycloak, KeycloakR.ToeknInfo.access_token, "", "", "")
                Else
                    tmpAccumulatePrivilege_ExeErrCode = SAPI.API_AccumulatePrivilege(UID, PWD, RestMember_authType_Type.normal_authType, "", "", "", "", "")
                End If

                ' Success is recorded in GetHardWarePackageChecked, so later calls return True
                ' early without asking the server.
                If tmpAccumulatePrivilege_ExeErrCode = 0 Then
                    SAPI.GA_SendEvent(GA_EventAction.ClickAddMyDriveSpace4, UID)
                    PF.GetHardWarePackageChecked = True
                    MsgBox(PF.GetWording("oobe_get_space_success", True), , PF.GetWording("oobe_get_space_title", True))
                Else

                    ' Each Retry repeats the same accumulate call with the same auth choice. The
                    ' loop ends on the first success or when the user picks Cancel, and Cancel
                    ' leaves the flag unset.
                    Do While MsgBox(PF.GetWording("oobe_get_space_relogin", True), MsgBoxStyle.RetryCancel, PF.GetWording("oobe_get_space_fail", True)) = MsgBoxResult.Retry

                        If LoginRegByeOPENID Then
                            tmpAccumulatePrivilege_ExeErrCode = SAPI.API_AccumulatePrivilege(UID, PWD, RestMember_authType_Type.openid_openId_authType, Url_keycloak, KeycloakR.ToeknInfo.access_token, "", "", "")
                        Else
                            tmpAccumulatePrivilege_ExeErrCode = SAPI.API_AccumulatePrivilege(UID, PWD, RestMember_authType_Type.normal_authType, "", "", "", "", "")
                        End If

                        If tmpAccumulatePrivilege_ExeErrCode = 0 Then
                            SAPI.GA_SendEvent(GA_EventAction.ClickAddMyDriveSpace4, UID)
                            PF.GetHardWarePackageChecked = True
                            MsgBox(PF.GetWording("oobe_get_space_success", True), , PF.GetWording("oobe_get_space_title", True))
                            Exit Do
                        End If
                    Loop
                End If
            End If

        ElseIf Hasprivilege_ExeErrCode = 250 OrElse Hasprivilege_ExeErrCode = 275 Then
            ' Codes 250 and 275 need no dialog but still mark the check as done.
            PF.GetHardWarePackageChecked = True
        End If
    End Function

    ''' <summary>
    ''' Plain ID/password sign-in using the UID and PWD fields. UserOPLogin is passed to the token
    ''' request and decides whether the sign-in and failure events are sent. Success hands off to
    ''' ActionAfterLoginOK, which closes the form.
    ''' </summary>
    Private Sub Login(Optional ByVal FromReSendEmail As Boolean = False, Optional UserOPLogin As Boolean = False)
        Me.Cursor = Cursors.WaitCursor
        Button_Login.Enabled = False
        TextBox_ID.Enabled = False
        Me.TextBox_Password.Enabled = False

        ' The business-account flag is cleared before each attempt and set again from
        ' Show_Business_Tab only after success.
        PF.SetBusiness_IsBusinessAccount(False)

        Try

            'for mpssoesbilogin to check is from Panel
            SAPI.isFromPanel = True

            TokenWatcher_Init()
            RTR = SAPI.API_RequestToken4(UID, PWD, UserOPLogin)

            If RTR.RequestToken_Status = 0 Then
                ActionAfterLoginOK(UserOPLogin)
            Else
                If UserOPLogin Then
                    SAPI.GA_SendEvent(GA_EventAction.LogInFail, UID)
                End If
                Call LoginFailHandle(RTR)
            End If
            ' Reached after both success and failure, but skipped when the request throws.
            PF.CreateMySyncFolderShortcut = False
        Catch ex As Exception
            PF.debugLog2("LoginForm", "login error:" + ex.Message, PublicFunction.LogLevel.Error2)
            ' As in Login_Captcha, an exception becomes the exception status so the failure path
            ' still runs.
            RTR.RequestToken_Status = weldeBex.ServerAPI_AAA.RequestTokenStatus._request_token_exception
            Call LoginFailHandle(RTR)
        End Try
        Button_Login.Enabled = True
        TextBox_ID.Enabled = True
        Me.TextBox_Password.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Finishes a successful sign-in. It clears the password-reset and timeout flags and records a
    ''' newer EULA version for public clients. It then waits for email confirmation, starts
    ''' team-folder sync when configured, runs the package check and closes with OK. Leaving the
    ''' confirmation wait early returns without setting CloseFlag or closing.
    ''' </summary>
    Private Sub ActionAfterLoginOK(UserOPLogin As Boolean)

        PF.PC_Need_Reset_Password = False
        PF.PC_Password_Timeout = False

        If PF.IsPrivateClient = False Then
            Dim tmpCheckEulaReturn As PublicFunction.CheckEulaReturn = PF.CheckEula(UID)
            If tmpCheckEulaReturn.HadNewEula Then
                PF.EulaVersion = tmpCheckEulaReturn.NewEulaVersion
            End If
        End If

        If UserOPLogin Then
            SAPI.GA_SendEvent(GA_EventAction.ClickLogIn, UID)
        End If
        PF.SetBusiness_IsBusinessAccount(Show_Business_Tab)


        If PF.IsPrivateClient = False Then

            ' Polls the account info once a second on the UI thread until the server reports the
            ' email as confirmed; closing the window meanwhile ends the wait without signing in.
            Do While SAPI.Package_isemailconfirmed = 0
                SAPI.API_GetInfo()
                Application.DoEvents()
                If Me.IsDisposed OrElse Not Me.Visible OrElse Me.DialogResult <> DialogResult.None Then Exit Sub
                System.Threading.Thread.Sleep(1000)
                PF.debugLog2("LoginForm", "Package_isemailconfirmed:" & SAPI.Package_isemailconfirmed, PublicFunction.LogLevel.Info)
            Loop

        End If

        'For BI-872 [Private Cloud][Team Folder] Auto start synchronization when start PC. (since 2.9.1 631 RM)
        If PF.GetPrivateClientTeamAutoStart Then
            ' Runs only when the private-client team auto-start setting is on.
            TeamFolder_StartAndSyncAll(False)
        End If

        ' CloseFlag is set before Close, as on every successful path in this file.
        CloseFlag = True
        CheckHardwarePackage(UserOPLogin)
        Button_Login.Enabled = True
        Me.Cursor = Cursors.Default
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button_OTP_Click(sender As Object, e As EventArgs) Handles Button_OTP.Click
        Call OTP_Login()
    End Sub

    ''' <summary>
    ''' Sign-in with a one-time code; an empty code does nothing. When OpenShowStepType is OTP, the
    ''' request carries an empty ID and password. Otherwise the ID and password boxes are sent along
    ''' with the code.
    ''' </summary>
    Private Sub OTP_Login()
        If TextBox_OTP.Text.Trim = "" Then
            Exit Sub
        End If
        TextBox_OTP.Enabled = False
        Button_OTP.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Try


            'for mpssoesbilogin to check is from Panel
            SAPI.isFromPanel = True

            TokenWatcher_Init()
            If OpenShowStepType = LoginStepType.OTP Then
                RTR = SAPI.API_RequestToken4("", "", TextBox_OTP.Text)
            Else
                RTR = SAPI.API_RequestToken4(TextBox_ID.Text.Trim, TextBox_Password.Text.Trim, TextBox_OTP.Text)
            End If

            If RTR.RequestToken_Status = 0 Then
                ' IsOTPLogin is set only when the token request succeeds.
                PF.IsOTPLogin = True
                CloseFlag = True
                CheckHardwarePackage(True)
                Button_OTP.Enabled = True
                Me.Cursor = Cursors.Default
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()

            Else
                Call LoginFailHandle(RTR)
            End If
        Catch ex As Exception

        End Try
        Button_OTP.Enabled = True
        TextBox_OTP.Enabled = True
        Me.Cursor = Cursors.Default
        ' When the form was opened for the OTP step, the step type is reset and DialogResult is
        ' set to OK after any outcome. The caller therefore sees OK even when the request failed
        ' or threw.
        If OpenShowStepType = LoginStepType.OTP Then
            OpenShowStepType = LoginStepType.None
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub Button_Captcha_Click(sender As Object, e As EventArgs) Handles Button_Captcha.Click
        Call Captcha_Login()
    End Sub

    ''' <summary>
    ''' Captcha sign-in from the separate captcha step, reading its own password box and picture Tag
    ''' rather than the main panel's. Unlike Login_Captcha, it shows no captcha-specific message,
    ''' and an exception is dropped without calling LoginFailHandle.
    ''' </summary>
    Private Sub Captcha_Login()
        If TextBox_Captcha.Text.Trim = "" Then
            Exit Sub
        End If
        Button_Captcha.Enabled = False
        TextBox_Captcha.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Dim c1 As System.Collections.Specialized.NameValueCollection = Nothing
        Try
            If PictureBox_Captcha.Tag IsNot Nothing Then
                c1 = PictureBox_Captcha.Tag
            End If
        Catch ex As Exception

        End Try

        Try
            'for mpssoesbilogin to check is from Panel
            SAPI.isFromPanel = True

            Dim tmpCaptchaURL_B As String = ""
            Try
                ' Same fallback as Login_Captcha: a Nothing Tag makes this throw, leaving the URL
                ' empty.
                tmpCaptchaURL_B = c1("CaptchaURL_B")
            Catch ex As Exception

            End Try

            TokenWatcher_Init()
            ' An empty tmpCaptchaURL_B selects the three-argument request.
            If tmpCaptchaURL_B = "" Then
                RTR = SAPI.API_RequestToken4(TextBox_ID.Text.Trim, TextBox_Captcha_PWD.Text.Trim, TextBox_Captcha.Text)
            Else
                If Not String.IsNullOrEmpty(tmpCaptchaURL_B) Then
                    RTR = SAPI.API_RequestToken4(TextBox_ID.Text.Trim, TextBox_Captcha_PWD.Text.Trim, TextBox_Captcha.Text, tmpCaptchaURL_B)
                End If
            End If

            If RTR.RequestToken_Status = 0 Then
                CloseFlag = True
                CheckHardwarePackage(True)
                Button_Captcha.Enabled = True
                Me.Cursor = Cursors.Default
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                Call LoginFailHandle(RTR)
            End If
        Catch ex As Exception

        End Try
        TextBox_Captcha.Enabled = True
        Button_Captcha.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

#Region "CreateAccount"

    Private Sub TextBox_New_ID_LostFocus(sender As Object, e As EventArgs) Handles TextBox_New_ID.LostFocus
        Call Change_Button_CreateAccount()
    End Sub

    Private Sub TextBox_New_ID_GotFocus(sender As Object, e As EventArgs) Handles TextBox_New_ID.GotFocus
    End Sub

    Private Sub TextBox_New_PWD_LostFocus(sender As Object, e As EventArgs) Handles TextBox_New_PWD.LostFocus
        Call Change_Button_CreateAccount()
    End Sub

    Private Sub TextBox_New_PWD_GotFocus(sender As Object, e As EventArgs) Handles TextBox_New_PWD.GotFocus
    End Sub

    Private Sub TextBox_New_PWDC_LostFocus(sender As Object, e As EventArgs) Handles TextBox_New_PWDC.LostFocus
    End Sub

    Private Sub TextBox_New_PWDC_GotFocus(sender As Object, e As EventArgs) Handles TextBox_New_PWDC.GotFocus
    End Sub

    Private Sub CheckBox_I_Agree_BRIVERIA_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_I_Agree_BRIVERIA.CheckedChanged
        Call Change_Button_CreateAccount()
    End Sub

    Private Sub CheckBox_I_Agree_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_I_Agree.CheckedChanged
        Call Change_Button_CreateAccount()
    End Sub

    ''' <summary>
    ''' Called on field focus loss and when either agreement box changes. It enables the create
    ''' button and keeps Button_Op_Next in step with it.
    ''' </summary>
    Private Sub Change_Button_CreateAccount()
        Button_CreateAccount.Enabled = True
        Button_Op_Next.Enabled = Button_CreateAccount.Enabled
    End Sub

    ''' <summary>
    ''' Validates with CheckUidPwd, which checks only the ID and agreement boxes for openid
    ''' accounts, and moves to the EDM step if it passes. The create button is re-enabled on both
    ''' paths.
    ''' </summary>
    Private Sub Button_CreateAccount_Click(sender As Object, e As EventArgs) Handles Button_CreateAccount.Click
        Button_CreateAccount.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        If CheckUidPwd(LoginRegByeOPENID) Then
            Button_CreateAccount.Enabled = True
        Else
            Button_CreateAccount.Enabled = True
            Me.Cursor = Cursors.Default
            Exit Sub
        End If
        ShowLoginStep(LoginStepType.EDM, Nothing)
        Button_CreateAccount.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Resets the ID error indicators, then requires a non-empty ID that passes isEmail; both
    ''' failures show the same message and the error picture.
    ''' </summary>
    Private Function CheckUid() As Boolean

        Label_CreateAccount_ASUSID.ForeColor = Label_LoginASUSID.ForeColor
        PictureBox_ID_Err.Visible = False
        Label_CreateAccount_ASUSID_E.Visible = False
        If TextBox_New_ID.Text.Trim = "" Then
            PictureBox_ID_Err.Visible = True
            MsgBox(PF.GetWording("FormSetAccountInfo_emailMsg", True), , Me.Text)
            Return False
        End If

        If isEmail(TextBox_New_ID.Text.Trim) = False Then
            PictureBox_ID_Err.Visible = True
            MsgBox(PF.GetWording("FormSetAccountInfo_emailMsg", True), , Me.Text)
            Return False
        End If

        Return True
    End Function

    Private Function isEmail(inStr As String) As Boolean

        isEmail = True
        Dim tmpWorking As String = inStr
        '//Make sure dont have 2 @ or . in right place
        If tmpWorking.IndexOf("@") > 0 Then
            tmpWorking = tmpWorking.Substring(tmpWorking.IndexOf("@"))
            ' tmpWorking now starts with the first @, so any @ found past index 0 is a second one.
            If tmpWorking.LastIndexOf("@") > 0 Then
                Return False
            Else
                If tmpWorking.IndexOf(".") > 0 Then
                    tmpWorking = tmpWorking.Substring(tmpWorking.IndexOf("."))
                    If tmpWorking.Length <= 1 Then
                        Return False
                    End If
                Else
                    Return False
                End If
            End If

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Requires at least 8 characters after trimming. It then scans the untrimmed text one
    ''' character at a time: digits, the listed punctuation and ASCII letters are allowed, and the
    ''' first other character, such as a space or an accented letter, fails the check. A too-short
    ''' password gets a message box; a bad character only turns the label red and shows the error
    ''' picture.
    ''' </summary>
    Private Function CheckPwd() As Boolean

        CheckPwd = True
        Label_CreateAccount_Password.ForeColor = Label_LoginASUSID.ForeColor
        PictureBox_PWD_Err.Visible = False
        Label_CreateAccount_Password_E.Visible = False
        Label_CreateAccount_CPassword_E.Visible = False

        If TextBox_New_PWD.Text.Trim.Length < 8 Then
            MsgBox(PF.GetWording("Dialogue_pass_length", True), , Me.Text)
            PictureBox_PWD_Err.Visible = True
            CheckPwd = False
            Exit Function
        End If

        Dim tmpPW As String = TextBox_New_PWD.Text
        For pwdi As Integer = 0 To tmpPW.Length - 1
            Dim currentCharacter As String = tmpPW.Substring(pwdi, 1)
            If Not IsNumeric(currentCharacter) Then

                'When the ASCII code is NOT a number
                If Not "`~!@#$%^&*()_-+=|\}]{[:;""'?/>.<,".IndexOf(currentCharacter) >= 0 Then 'special character
                    If Not "abcdefghijklmnopqrstuvwxyz".IndexOf(currentCharacter) >= 0 Then 'a~z (97 ~ 122)
                        If Not "ABCDEFGHIJKLMNOPQRSTUVWXYZ".IndexOf(currentCharacter) >= 0 Then 'A~Z (65 ~90 )
                            Label_CreateAccount_Password_E.Text = PF.GetWording("", True)
                            PictureBox_PWD_Err.Visible = True
                            Label_CreateAccount_Password.ForeColor = Color.Red
                            CheckPwd = False
                            Exit For
                        End If
                    End If
                End If

            End If
        Next
    End Function

    ''' <summary>
    ''' Fails when the confirmation is empty or, for a non-empty password, when the two trimmed
    ''' values differ. E.g. password "abcdefgh" with confirmation "abcdefgh " passes because both
    ''' are trimmed.
    ''' </summary>
    Private Function CheckPwdC() As Boolean

        Label_CreateAccount_CPassword.ForeColor = Label_LoginASUSID.ForeColor
        If Not (TextBox_New_PWD.Text.Trim.Length <= 0 _
    OrElse TextBox_New_PWD.Text.Trim = TextBox_New_PWDC.Text.Trim) _
    OrElse TextBox_New_PWDC.Text.Trim.Length = 0 Then

            PictureBox_CPWD_Err.Visible = True
            MsgBox(PF.GetWording("FormSetAccountInfo_pwdMsg", True), , Me.Text)
            Return False

        Else
            PictureBox_CPWD_Err.Visible = False
            Label_CreateAccount_CPassword.ForeColor = Label_LoginASUSID.ForeColor
            Label_CreateAccount_CPassword_E.Visible = False
            Return True
        End If

    End Function

    ''' <summary>
    ''' Runs the create-account checks in order and stops at the first failure; the result defaults
    ''' to True. Openid accounts only need a valid ID, while others also go through CheckPwd and
    ''' CheckPwdC. Both agreement boxes must be ticked, and each missing one shows the same message.
    ''' When all checks pass, a public client also records a newer EULA version for the new ID.
    ''' </summary>
    Private Function CheckUidPwd(isOpenid As Boolean) As Boolean
        CheckUidPwd = True

        If isOpenid Then
            If Not CheckUid() Then
                CheckUidPwd = False
                Exit Function
            End If
        Else
            ' This message does not end the method; the checks below still run and decide the
            ' result.
            If TextBox_New_ID.Text = "" OrElse TextBox_New_PWD.Text = "" OrElse TextBox_New_PWDC.Text = "" Then
                MsgBox(PF.GetWording("fill_required_field", True), , Me.Text)
            End If

            If Not CheckUid() Then
                CheckUidPwd = False
                Exit Function
            End If

            If Not CheckPwd() Then
                CheckUidPwd = False
                Exit Function
            End If

            If Not CheckPwdC() Then
                CheckUidPwd = False
                Exit Function
            End If
        End If

        If CheckBox_I_Agree.Checked = False Then
            MsgBox(PF.GetWording("form_already_read_EULA_yet", True), , Me.Text)
            CheckUidPwd = False
        ElseIf CheckBox_I_Agree_BRIVERIA.Checked = False Then
            MsgBox(PF.GetWording("form_already_read_EULA_yet", True), , Me.Text)
            CheckUidPwd = False
        Else
            If PF.IsPrivateClient = False Then
                Dim tmpCheckEulaReturn As PublicFunction.CheckEulaReturn = PF.CheckEula(TextBox_New_ID.Text)
                If tmpCheckEulaReturn.HadNewEula Then
                    PF.EulaVersion = tmpCheckEulaReturn.NewEulaVersion
                End If
            End If
        End If

    End Function

#End Region

    Private Sub LinkLabel_Unlock_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_Unlock.LinkClicked
        OpenUrl("https://service.cloudvault.example/otp/", False)
    End Sub

    ''' <summary>
    ''' The target URL comes from the clicked link's LinkData; if reading it throws, an empty string
    ''' is passed to OpenUrl.
    ''' </summary>
    Private Sub LinkLabel_EULA_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_EULA.LinkClicked
        Dim tmpURL As String = ""
        Try
            tmpURL = e.Link.LinkData
        Catch ex As Exception

        End Try
        OpenUrl(tmpURL, False)
    End Sub

    ''' <summary>
    ''' Same as the first agreement link: LinkData gives the URL, or an empty string if reading it
    ''' throws.
    ''' </summary>
    Private Sub LinkLabel_EULA_BRIVERIA_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_EULA_BRIVERIA.LinkClicked
        Dim tmpURL As String = ""
        Try
            tmpURL = e.Link.LinkData
        Catch ex As Exception

        End Try
        OpenUrl(tmpURL, False)
    End Sub

    ''' <summary>
    ''' A private client opens the configured forgot-password page. When none is set, the page is
    ''' built from the typed gateway URL by replacing its "/sg/" segment with the password-forget
    ''' route. A public client opens a fixed page.
    ''' </summary>
    Private Sub LinkLabel_ForgotPWD_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_ForgotPWD.LinkClicked
        If PF.IsPrivateClient Then
            If PF.GetPrivateClientForgetPasswordURL() = "" Then
                OpenUrl(TextBox_InputSG_SGurl.Text.Replace("/sg/", "/navigate/a/#/password/forget"), False)
            Else
                OpenUrl(PF.GetPrivateClientForgetPasswordURL(), False)
            End If
        Else
            OpenUrl("https://service.cloudvault.example/recovery/", False)
        End If
    End Sub

End Class
End Namespace
