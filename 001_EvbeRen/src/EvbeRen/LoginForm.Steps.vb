' Drives a multi-step login and registration wizard inside one form by redrawing it for whichever
' step is requested. ShowLoginStep records the step in NowStep, centers the form once, and fills
' the chosen page's labels and buttons from PF.GetWording. It points the shared Button_Op_Next and
' Button_Op_Back at a hidden step button by copying that button's text and putting a name string
' in their Tag. It then sets the page's background and selects its tab. Some steps do real work as
' well: Login can log in straight away, OpenIdLogin runs a browser or openid round trip and may
' close the form, captcha steps load an image from a URL in InData, and registration steps fill a
' country list from the server. Several branches fall back by calling ShowLoginStep again with
' another step. They share NowStep, SelPage, firstLoadForm, RTR, CountryInfoList and
' list_countryYear.
Imports weldeBex
Imports weldeBex.PublicFunction
Imports ACVsWin

Namespace EvbeRen
Partial Public Class LoginForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows one wizard step. InData carries step-specific values under keys such as FromStep, UID,
    ''' MFA_ID, midwayToken, target, expiryDttmMillis, CaptchaURL and CaptchaURL_B_Had. It defaults
    ''' to Nothing, and only the OpenIdLogin branch checks for that. MFA, MFA2 and
    ''' Captcha_BeforeLogin_Backup index it outside any Try, so callers of those steps pass a
    ''' collection. For the captcha steps that read it inside a Try, a missing collection is caught
    ''' and logged.
    ''' </summary>
    Private Sub ShowLoginStep(StepType As LoginStepType, Optional InData As Collections.Specialized.NameValueCollection = Nothing)
        ' The step is recorded before any other work. A fallback call further down, such as the
        ' WebView2 or SAML failure paths, overwrites it with the step that is finally shown.
        NowStep = StepType
        LoginFromSizeSet()
        ' Every step panel is switched on each time. The step the user sees is decided by the tab
        ' selected at the end, not by these flags.
        Panel_BeforeLogin.Visible = True
        Panel_ForBRIVERIA.Visible = True
        Panel_Login.Visible = True
        Panel_OTP.Visible = True
        Panel_Captcha.Visible = True
        Panel_CreateAccount.Visible = True
        ' Restoring the normal window state first makes Width and Height the normal-size values
        ' that the centering below uses.
        Me.WindowState = FormWindowState.Normal
        ' Centering happens only on the first call, so later steps leave the form wherever the
        ' user moved it.
        If firstLoadForm Then
            Try
                ' With a 1920-pixel working area and an 800-pixel form, Left becomes (1920 - 800)
                ' / 2 = 560. Any exception is swallowed and leaves the position unchanged.
                Me.Left = (My.Computer.Screen.WorkingArea.Width - Me.Width) / 2
            Catch ex As Exception
            End Try
            Try
                Me.Top = (My.Computer.Screen.WorkingArea.Height - Me.Height) / 2
            Catch ex As Exception
            End Try
            firstLoadForm = False
        End If
        ' The Login tab is the default page. A StepType that matches none of the branches below
        ' therefore ends on the Login tab.
        SelPage = GetLoginTabIndex(LoginStepType.Login)
        ' In the first-run step the title and first text line are blanked, and only the second
        ' body wording is shown.
        If StepType = LoginStepType.ForBRIVERIA Then
            Label_ForBRIVERIA_Title.Text = ""
            Label_ForBRIVERIA_text1.Text = ""
            Label_ForBRIVERIA_text2.Text = PF.GetWording("oobe1_body2", True)
            Button_StartAWS.Text = PF.GetWording("Button_Next", True)
            Button_StartAWS.Tag = "btn_green"
            Button_StartAWS.Visible = False

            ' Button_StartAWS stays hidden and the shared Next button takes its text. Its Tag
            ' holds a name string for that button, a pairing that recurs in every step that uses
            ' the shared bar.
            Button_Op_Next.Text = Button_StartAWS.Text
            Button_Op_Next.Tag = "Button_StartAWS"
            Button_Op_Next.Visible = True
            ' This step has no way back, so the shared Back button is emptied and hidden.
            Button_Op_Back.Text = ""
            Button_Op_Back.Tag = ""
            Button_Op_Back.Visible = False
            Panel_Op.Visible = True

            SelPage = GetLoginTabIndex(LoginStepType.ForBRIVERIA)

            ' Backgrounds follow one pattern throughout: a file of the given name in
            ' PF.PicResxPath wins. Otherwise the embedded resource is assigned when the page does
            ' not already refer to it.
            If IO.File.Exists(PF.PicResxPath & "pic_01.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "pic_01.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.pic_01 Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.pic_01
                End If
            End If
        ElseIf StepType = LoginStepType.BeforeLogin Then
            ' In the choice step, the user picks between logging in with an existing ID and
            ' registering a new one via two radio buttons.
            Label_BeforeLogin.Text = PF.GetWording("Form_remind_verification_welcome_title", True)
            RadioButton_HadID.Text = PF.GetWording("Btn_Login", True)
            RadioButton_NotHave.Text = PF.GetWording("Form_register_title", True)
            Label_Reg_OR.Text = PF.GetWording("Login_Page_Or", True)
            Label_Login_OR.Text = PF.GetWording("Login_Page_Or", True)
            Button_Wait_OpenID_Login_Cancel.Text = PF.GetWording("Button_Cancel", True)

            ' The "had ID" panel stretches to 10 pixels short of the outer panel's right edge, and
            ' the other panel copies that width. For example, an outer width of 600 with Left 40
            ' gives 600 - 40 - 10 = 550.
            Panel_HadID.Width = Panel_BeforeLogin.Width - Panel_HadID.Left - 10
            Panel_NotHave.Width = Panel_HadID.Width

            Button_Op_Next.Text = PF.GetWording("Button_Next", True)
            Button_Op_Next.Tag = "Button_BeforeLogin_Next"
            Button_Op_Next.Visible = True
            Button_Op_Back.Text = PF.GetWording("Btn_back", True)
            Button_Op_Back.Tag = "Button_BeforeLogin_Back"
            Button_Op_Back.Visible = True
            Panel_Op.Visible = True

            ' Both the login and the registration credentials are cleared here. With both
            ' passwords empty, the auto-login test in the Login step cannot fire after passing
            ' through this step.
            TextBox_ID.Text = ""
            TextBox_Password.Text = ""

            TextBox_New_ID.Text = ""
            TextBox_New_PWD.Text = ""
            TextBox_New_PWDC.Text = ""

            SelPage = GetLoginTabIndex(LoginStepType.BeforeLogin)
            If IO.File.Exists(PF.PicResxPath & "client_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "client_login.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.client_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.client_login
                End If
            End If

        ElseIf StepType = LoginStepType.InputSG Then
            ' The service gateway URL step.
            Label_InputSG_Title.Text = PF.GetWording("WebStorage_oobe_3-2_title", True)
            Label_InputSG_SGurl.Text = PF.GetWording("Form_login_serviceURL", True)

            ' The remember box exists only when the user may type the URL. Prefill order: the
            ' stored registry URL if remembering is on, otherwise a preset value.
            CheckBox_InputSG_RemSG.Visible = False
            If PF.GetPrivateClientSG_Url_InputByUser() = True Then
                CheckBox_InputSG_RemSG.Visible = True
                CheckBox_InputSG_RemSG.Text = PF.GetWording("sso_remember_url", True)
                CheckBox_InputSG_RemSG.Checked = PF.Get_SG_URL_Rem
                If CheckBox_InputSG_RemSG.Checked = True Then
                    TextBox_InputSG_SGurl.Text = PF.RegkeyServiceGatewayURL
                End If
                ' The box is unchecked before the preset is filled in. Checking emptiness after
                ' the preset would always find text. For example, with remembering on but no
                ' stored URL, the box ends unchecked and the text box holds the preset.
                If String.IsNullOrEmpty(TextBox_InputSG_SGurl.Text) Then
                    CheckBox_InputSG_RemSG.Checked = False
                End If
                If String.IsNullOrEmpty(TextBox_InputSG_SGurl.Text) Then
                    TextBox_InputSG_SGurl.Text = PF.GetPrivateClientSG_Url_Input_Pre()
                End If
            End If
            ' A blank SSO wording falls back to "____" so the link still has something to click.
            ' Otherwise two trailing spaces are added, and the link covers the whole text.
            ' Visibility is only ever turned on here, never off.
            If PF.GetPrivateClient_ShowSAML = True Then
                LinkLabel_InputSG_GoToSSO.Links.Clear()
                Dim _S = PF.GetWording("SSO_login", True)
                If String.IsNullOrEmpty(_S) Then
                    LinkLabel_InputSG_GoToSSO.Text = "____"
                Else
                    LinkLabel_InputSG_GoToSSO.Text = _S & "  "
                End If
                LinkLabel_InputSG_GoToSSO.Links.Add(0, LinkLabel_InputSG_GoToSSO.Text.Length)
                LinkLabel_InputSG_GoToSSO.Visible = True
            End If

            Button_InputSG_Next.Text = PF.GetWording("Button_Next", True)
            ' Both the page's own Next button and the shared Back button are hidden; the shared
            ' Next button takes over the page's Next.
            Button_InputSG_Next.Visible = False

            Button_Op_Next.Text = Button_InputSG_Next.Text
            Button_Op_Next.Tag = "Button_InputSG_Next"
            Button_Op_Next.Visible = True
            Button_Op_Back.Visible = False
            Panel_Op.Visible = True

            SelPage = GetLoginTabIndex(LoginStepType.InputSG)

            If IO.File.Exists(PF.PicResxPath & "client_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "client_login.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.client_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.client_login
                End If
            End If

        ElseIf StepType = LoginStepType.Login Then
            ' Captcha controls left over from an earlier attempt are hidden and their saved data
            ' dropped. The Captcha step shows them again on this same Login tab.
            Label_LoginCaptcha.Visible = False
            TextBox_LoginCaptcha.Visible = False
            PictureBox_LoginCaptcha.Visible = False
            PictureBox_LoginCaptcha.Tag = Nothing

            ' Entering the plain login step resets the SAML login flag.
            PF.SSO_LoginInSAML = False
            TextBox_ID.TipText = PF.GetWording("Login_Page_Account", True)
            TextBox_Password.TipText = PF.GetWording("Login_tip_password", True)
            Label_Login_Title.Text = PF.GetWording("WebStorage_oobe_3-2_title", True)
            ' Trim makes a whitespace-only OpenID URL count as none, so the ID and password labels
            ' get their wording.
            If PF.GetPrivateClient_OpenIDUrl.Trim.Length = 0 Then
                Label_LoginASUSID.Text = PF.GetWording("Form_AccountInfo_Label_Title", True) & " "
                Label_LoginPassword.Text = PF.GetWording("Guide_stepLogin_password", True)
            End If
            LinkLabel_ForgotPWD.Text = PF.GetWording("have_problem_login", True)
            LinkLabel_Login_ForgotPwd.Text = PF.GetWording("forgot_password_button", True)
            ' For private clients, enabled password recovery with no URL shows
            ' LinkLabel_Login_ForgotPwd, and one with a URL shows LinkLabel_ForgotPWD. Disabled
            ' recovery hides both links. The EULA link, the two social sign-in buttons, the "or"
            ' label and its bars are hidden too. Other clients always show LinkLabel_ForgotPWD.
            If PF.IsPrivateClient Then
                If PF.GetPrivateClientForgetPassword() Then
                    If PF.GetPrivateClientForgetPasswordURL() = "" Then
                        LinkLabel_ForgotPWD.Visible = False
                        LinkLabel_Login_ForgotPwd.Visible = True
                    Else
                        LinkLabel_ForgotPWD.Visible = True
                        LinkLabel_Login_ForgotPwd.Visible = False
                    End If
                Else
                    LinkLabel_ForgotPWD.Visible = False
                    LinkLabel_Login_ForgotPwd.Visible = False
                End If
                LinkLabel_EULA.Visible = False
                Button_Login_Google.Visible = False
                Button_Login_FB.Visible = False
                Label_Login_OR.Visible = False
                Panel_Login_Bar1.Visible = False
                Panel_Login_Bar2.Visible = False
            Else
                LinkLabel_ForgotPWD.Visible = True
            End If
            ' This flag can show LinkLabel_Login_ForgotPwd even when the private-client settings
            ' above hid it.
            If isPrivateCloudHadpPsswordForget Then
                LinkLabel_Login_ForgotPwd.Visible = True
            End If

            If PF.GetPrivateClient_OpenIDUrl.Trim.Length = 0 Then
                If PF.GetPrivateClientSG_Url_InputByUser() = True OrElse PF.GetPrivateClientPassSslError Then
                    Try
                    Catch ex As Exception
                    End Try
                End If
                Button_Login.Text = PF.GetWording("Btn_Login", True)
                Button_Login.Tag = "btn_green"
                Button_Login_Back.Text = PF.GetWording("Btn_back", True)
                Button_Login_Back.Tag = "btn_gray"
                ' A private client gets a Back button only when the user typed the gateway URL,
                ' since there is an earlier step to return to. Other clients always get one.
                If PF.IsPrivateClient Then
                    If PF.GetPrivateClientSG_Url_InputByUser() = True Then
                        Button_Op_Back.Visible = True
                    Else
                        Button_Op_Back.Visible = False
                    End If
                Else
                    Button_Op_Back.Visible = True
                End If
                ' Button_Login and Button_Login_Back stay hidden, and the shared bar carries their
                ' text and names.
                Button_Login.Visible = False
                Button_Op_Next.Text = Button_Login.Text
                Button_Op_Next.Tag = "Button_Login"
                Button_Op_Next.Visible = True
                Button_Login_Back.Visible = False
                Button_Op_Back.Text = Button_Login_Back.Text
                Button_Op_Back.Tag = "Button_Login_Back"
                Panel_Op.Visible = True
                ' The typed password survives only when it equals the registration password.
                ' Anything else is cleared, so the auto-login test further down fails.
                If TextBox_Password.Text <> TextBox_New_PWD.Text Then
                    TextBox_Password.Text = ""
                End If
            End If
            SelPage = GetLoginTabIndex(LoginStepType.Login)

            If IO.File.Exists(PF.PicResxPath & "client_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "client_login.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.client_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.client_login
                End If
            End If


            ' In OpenID mode the ID and password fields and both shared buttons are hidden,
            ' leaving Button_OpenIDLogin as the only way on. The bar panel itself stays visible.
            If PF.GetPrivateClient_OpenIDUrl.Trim.Length > 0 Then
                'openid
                Label_LoginASUSID.Visible = False
                TextBox_ID.Visible = False
                Label_LoginPassword.Visible = False
                TextBox_Password.Visible = False
                Button_Login_Back.Visible = False
                Button_Login.Visible = False

                Button_Op_Next.Visible = False
                Button_Login_Back.Visible = False
                Button_Op_Back.Visible = False
                Panel_Op.Visible = True

                Button_OpenIDLogin.Text = PF.GetWording("Btn_Login", True)
                Button_OpenIDLogin.Visible = True
            Else
                Button_OpenIDLogin.Visible = False
            End If


            'auto login the user
            If TextBox_Password.Text = TextBox_New_PWD.Text AndAlso Not String.IsNullOrEmpty(TextBox_Password.Text) Then
                ' This runs whatever the OpenID setting is: when the login password equals the
                ' registration password and is not empty, that pair is logged in at once. For
                ' example, both "abc" logs in, while both empty or "x" against "abc" does not.
                UID = TextBox_ID.Text.Trim
                PWD = TextBox_Password.Text.Trim
                Login(False, True)
            End If

        ElseIf StepType = LoginStepType.OpenIdLogin Then
            ' FromStep decides where to go back to when WebView2 is missing. It stays empty when
            ' InData or the key is absent.
            PF.debugLog2("LoginForm", "OpenIdLogin 1 !", LogLevel.Debug)
            Dim FromStep As String = ""
            If InData IsNot Nothing Then
                If Not String.IsNullOrEmpty(InData("FromStep")) Then
                    FromStep = InData("FromStep")
                End If
            End If

            ' Without the WebView2 runtime, the user sees a message and is sent back to SAMLLogin
            ' or Login according to FromStep. With any other FromStep the form closes with
            ' DialogResult OK. Exit Sub skips the tab selection at the end.
            If Not IsWebview2RuntimeInstall() Then
                PF.debugLog2("LoginForm", "OpenIdLogin Webview2Runtime not Install", LogLevel.Debug)
                If System.Windows.Forms.MessageBox.Show(PF.GetWording("Webview2_MSG", True), Me.Text, System.Windows.Forms.MessageBoxButtons.OK) = DialogResult.OK Then
                    If FromStep = "SAMLLogin" Then
                        ShowLoginStep(LoginStepType.SAMLLogin)
                    ElseIf FromStep = "Login" Then
                        ShowLoginStep(LoginStepType.Login)
                    Else
                        Me.Cursor = Cursors.Default
                        Me.DialogResult = DialogResult.OK
                        Me.Close()
                    End If
                End If
                Exit Sub
            End If
            ' The Login tab is chosen before the browser round trip, so that page is selected when
            ' the method reaches its end on any path that does not close the form.
            SelPage = GetLoginTabIndex(LoginStepType.Login)
            PF.debugLog2("LoginForm", "ShowBrowserFrom start", LogLevel.Debug)
            Dim rv As New BrowserFrom_return
            ' The SAML browser is opened with the SSO URL plus a relay state built from the SSO
            ' text box. Status "0" is treated as success.
            If PF.GetPrivateClient_ShowSAML Then
                rv = ShowBrowserFrom(Me.Icon, Me.Text, URL_SAML_Login_SSO & PF.GetRelayState(TextBox_SAML_Login_SSO.Text), BrowserForm.ShowUrlType.SAML)
                PF.debugLog2("LoginForm", "OpenIdLogin rv:" & rv.status, LogLevel.Debug)
                ' On success the private-client gateway URL goes both to the server API object and
                ' to the registry key before the returned data is passed to Login.
                If rv.status = "0" Then
                    SAPI.ServiceGatewayURL = PF.GetPrivateClientSG_Url
                    PF.RegkeyServiceGatewayURL = PF.GetPrivateClientSG_Url
                    Login(rv.ReturnData, True)
                Else
                    ' On failure a private client returns to the SAML URL step and others return
                    ' to the plain login step.
                    If PF.IsPrivateClient = True Then
                        ShowLoginStep(LoginStepType.SAMLLogin)
                    Else
                        ShowLoginStep(LoginStepType.Login)
                    End If
                End If
            Else
                ' The button is disabled and the wait cursor shown while the openid exchange runs.
                ' Each exit path below re-enables the button, apart from the success path, which
                ' closes the form.
                Button_OpenIDLogin.Enabled = False
                Application.UseWaitCursor = True
                Try
                    Dim rv2 = EduCaseOpenidLogin()
                    ' Status "0" means the openid exchange returned XML. That XML is turned into a
                    ' request token, and only an OK token status leads to fetching account info
                    ' and closing the form with OK.
                    If rv2.status = "0" Then
                        SAPI.ServiceGatewayURL = PF.GetPrivateClientSG_Url
                        PF.RegkeyServiceGatewayURL = PF.GetPrivateClientSG_Url


                        RTR = SAPI.API_RequestToken4(rv2.returnXML, True)
                        If RTR.RequestToken_Status = ServerAPI_AAA.RequestTokenStatus.OK Then
                            SAPI.API_GetInfo()
                            CloseFlag = True
                            Button_Login.Enabled = True
                            Me.Cursor = Cursors.Default
                            Me.DialogResult = DialogResult.OK
                            Button_OpenIDLogin.Enabled = True
                            Me.Close()
                        Else
                            ' Re-entering OpenIdLogin runs the whole openid exchange again rather
                            ' than just redrawing the page.
                            ShowLoginStep(LoginStepType.OpenIdLogin)
                            Button_OpenIDLogin.Enabled = True
                        End If
                    Else
                        PF.debugLog2("LoginForm", "educase login error:" & rv2.status, LogLevel.Error)
                        ' A failed exchange is retried only when its result asks for it with
                        ' showAgain. Otherwise the user stays on the current page with the button
                        ' re-enabled.
                        If rv2.showAgain Then
                            ShowLoginStep(LoginStepType.OpenIdLogin)
                        End If
                        Button_OpenIDLogin.Enabled = True
                    End If
                Catch ex As Exception
                    PF.debugLog2("LoginForm", "educase login error:" & ex.Message, LogLevel.Error)
                    Button_OpenIDLogin.Enabled = True
                End Try
                Application.UseWaitCursor = False
            End If
        ElseIf StepType = LoginStepType.SAMLLogin Then
            ' In the SAML URL step, the text box is prefilled from the stored SSO URL only if one
            ' exists and remembering is on. Otherwise it takes the gateway URL typed in the
            ' InputSG step, and if both are empty it keeps its current text.
            Label_SAML_Login_Title.Text = PF.GetWording("WebStorage_oobe_3-2_title", True)
            Label_SAML_Login_L1.Text = PF.GetWording("SSO_URL", True)
            CheckBox_SAML_URL_REM.Text = PF.GetWording("sso_remember_url", True)
            CheckBox_SAML_URL_REM.Checked = PF.Get_SAML_URL_Rem
            Dim GetSAMLURL = PF.Get_SAML_URL
            If Not String.IsNullOrEmpty(GetSAMLURL) AndAlso CheckBox_SAML_URL_REM.Checked Then
                TextBox_SAML_Login_SSO.Text = GetSAMLURL
            ElseIf Not String.IsNullOrEmpty(TextBox_InputSG_SGurl.Text) Then
                TextBox_SAML_Login_SSO.Text = TextBox_InputSG_SGurl.Text
            End If

            SelPage = GetLoginTabIndex(LoginStepType.SAMLLogin)

            Button_Op_Next.Text = PF.GetWording("Btn_Login", True)
            Button_Op_Next.Tag = "Button_SSO_GO"
            Button_Op_Next.Visible = True
            Button_Op_Back.Text = PF.GetWording("Btn_back", True)
            Button_Op_Back.Tag = "Button_SSO_BACK"
            Button_Op_Back.Visible = True
            If IO.File.Exists(PF.PicResxPath & "client_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "client_login.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.client_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.client_login
                End If
            End If
        ElseIf StepType = LoginStepType.OTP Then
            ' The entry, failure and lockout wordings are all loaded here. This branch does not
            ' change which of those labels are visible.
            Label_OTP_Title.Text = PF.GetWording("otp.authen", True)
            Label_OTP_Enter.Text = PF.GetWording("otp.entersecucode", True)
            Label_ReEnter.Text = PF.GetWording("otp.authfail", True)
            Label_OPT_Lock.Text = PF.GetWording("otp.lockedup", True)
            Button_OTP.Text = PF.GetWording("Btn_Login", True)
            Button_OTP.Tag = "btn_green"
            Button_OTP.Visible = False

            Button_Op_Next.Text = Button_OTP.Text
            Button_Op_Next.Tag = "Button_OTP"
            Button_Op_Next.Visible = True
            Button_Op_Back.Text = ""
            Button_Op_Back.Tag = ""
            Button_Op_Back.Visible = False
            Panel_Op.Visible = True

            ' The code box is emptied each time the step is shown, so a rejected code is not
            ' offered again.
            TextBox_OTP.Text = ""
            SelPage = GetLoginTabIndex(LoginStepType.OTP)
            If IO.File.Exists(PF.PicResxPath & "bg_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "bg_login.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.bg_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.bg_login
                End If
            End If
        ElseIf StepType = LoginStepType.MFA Then
            ' An empty or missing UID leaves _UID empty, and the %VALUE% placeholder in the text
            ' is then replaced with nothing.
            Dim _UID As String = ""
            If Not String.IsNullOrEmpty(InData("UID")) Then
                _UID = InData("UID")
            End If
            ' The MFA id is kept on the shared RTR object so it outlives this call.
            RTR.validateid = InData("MFA_ID")


            Label_MFA_Title.Text = PF.GetWording("OTP_Verification_Title", True)
            ' Every %VALUE% in the wording is replaced with the user id. For example, "sent to
            ' %VALUE%" with UID u1 becomes "sent to u1".
            Label_MFA_Text.Text = PF.GetWording("OTP_Verification_txt1", True).Replace("%VALUE%", _UID)
            Button_MFA_OK.Text = PF.GetWording("Button_Next", True)
            Button_MFA_Cancel.Text = PF.GetWording("Button_Back", True)
            Button_MFA_OK.Visible = False
            Button_MFA_Cancel.Visible = False

            Button_Op_Next.Text = Button_MFA_OK.Text
            Button_Op_Next.Tag = "Button_MFA_OK"
            Button_Op_Next.Visible = True
            Button_Op_Back.Text = Button_MFA_Cancel.Text
            Button_Op_Back.Tag = "Button_MFA_Cancel"
            Button_Op_Back.Visible = True
            Panel_Op.Visible = True
            SelPage = GetLoginTabIndex(LoginStepType.MFA)
            If IO.File.Exists(PF.PicResxPath & "bg_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "bg_login.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.bg_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.bg_login
                End If
            End If
        ElseIf StepType = LoginStepType.MFA2 Then
            ' In the second MFA step, the token and target default to empty strings when their
            ' keys are missing.
            Dim _midwayToken As String = ""
            If Not String.IsNullOrEmpty(InData("midwayToken")) Then
                _midwayToken = InData("midwayToken")

            End If
            Dim _target As String = ""
            If Not String.IsNullOrEmpty(InData("target")) Then
                _target = InData("target")

            End If

            ' The countdown starts from a blank label and a deadline reset to the Unix epoch,
            ' which remains in place when no expiry is supplied.
            Label_MFA2_TimeCount.Text = ""
            MFA2_TimeCount_time = New Date(1970, 1, 1)
            If Not String.IsNullOrEmpty(InData("expiryDttmMillis")) Then
                Try
                    ' The expiry arrives in milliseconds and is divided by 1000 before conversion
                    ' to a date. For example, 5000 becomes 5 seconds. A non-numeric value makes
                    ' Convert.ToInt64 throw; the Catch then leaves the timer untouched and the
                    ' epoch deadline in place.
                    MFA2_TimeCount_time = PF.GetDatetimeFromSecond(Convert.ToInt64(InData("expiryDttmMillis")) / 1000, True)
                    Timer_MFA2_TimeCount.Enabled = True
                    Timer_MFA2_TimeCount.Start()
                Catch ex As Exception

                End Try
            End If
            ToolTip1.SetToolTip(TextBox_MFA2_onetimeTicket, PF.GetWording("otp.entersecucode", True))

            Label_MFA2_Title.Text = PF.GetWording("device_bind_auth", True)
            Label_MFA2_Text1.Text = PF.GetWording("Two_Factor_Content1", True).Replace("%VALUE%", _target)
            ' The token rides along in the Tag of the first text label, empty when absent. The
            ' second label gets it in its Tag only when it is present.
            Label_MFA2_Text1.Tag = _midwayToken
            Label_MFA2_Text2.Text = PF.GetWording("device_bind_verificate_message", True)
            If Not String.IsNullOrEmpty(InData("midwayToken")) Then

                Label_MFA2_Text2.Tag = InData("midwayToken")
            End If
            ' The whole of the "no email" text is one link starting at character 0.
            LinkLabel_MFA2_NoEmail.Links.Clear()
            LinkLabel_MFA2_NoEmail.Text = PF.GetWording("Two_Factor_Content2", True)
            LinkLabel_MFA2_NoEmail.Links.Add(0, LinkLabel_MFA2_NoEmail.Text.Length)
            Button_MFA2_OK.Text = PF.GetWording("Verify_Button", True)
            Button_MFA2_Cancel.Text = PF.GetWording("Button_Back", True)
            Button_MFA2_OK.Visible = False
            Button_MFA2_Cancel.Visible = False

            Button_Op_Next.Text = Button_MFA2_OK.Text
            Button_Op_Next.Tag = "Button_MFA2_OK"
            Button_Op_Next.Visible = True
            Button_Op_Back.Text = Button_MFA2_Cancel.Text
            Button_Op_Back.Tag = "Button_MFA2_Cancel"
            Button_Op_Back.Visible = True
            Panel_Op.Visible = True
            SelPage = GetLoginTabIndex(LoginStepType.MFA2)

        ElseIf StepType = LoginStepType.Captcha OrElse StepType = LoginStepType.Captcha_BeforeLogin Then
            ' Both captcha variants show the captcha fields on the Login tab rather than a page of
            ' their own. The captcha text box is emptied each time.
            Label_LoginCaptcha.Visible = True
            Label_LoginCaptcha.Text = PF.GetWording("otp.imagecode", True)
            TextBox_LoginCaptcha.Text = ""
            TextBox_LoginCaptcha.Visible = True
            PictureBox_LoginCaptcha.Visible = True
            Try
                If Not String.IsNullOrEmpty(InData("CaptchaURL")) Then
                    Dim _URL As String = InData("CaptchaURL")
                    If _URL.IndexOf("://") < 0 Then
                        _URL = Web.HttpUtility.UrlDecode(_URL)
                    End If
                    ' The full InData collection is kept in the picture box Tag alongside the
                    ' image location.
                    PictureBox_LoginCaptcha.ImageLocation = _URL
                    PictureBox_LoginCaptcha.Tag = InData
                End If
                ' Any exception in this block, including one from a missing InData, is logged
                ' together with whatever image location the box holds.
                PictureBox_LoginCaptcha.Refresh()
            Catch ex As Exception
                PF.debugLog2("LoginForm", "PictureBox_LoginCaptcha load CaptchaURL:" & PictureBox_LoginCaptcha.ImageLocation & " ERROR:" & ex.Message, LogLevel.Error)
            End Try


            ' The background is replaced only when the file exists. Otherwise the page keeps its
            ' current background.
            SelPage = GetLoginTabIndex(LoginStepType.Login)

            If IO.File.Exists(PF.PicResxPath & "bg_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "bg_login.png")
            Else

            End If
        ElseIf StepType = LoginStepType.Captcha_Backup Then
            ' This variant uses the separate Captcha tab and always shows the password row. Its
            ' URL is used as given, with no decoding.
            Label_Captcha_Title.Text = PF.GetWording("otp.imagecode", True)
            Label_Captcha_text.Text = PF.GetWording("otp.enterbelow", True)
            Label_Captcha_PWD.Visible = True
            TextBox_Captcha_PWD.Visible = True
            Label_Captcha_PWD.Text = PF.GetWording("Guide_stepLogin_password", True)
            Label_WatYouSee.Text = PF.GetWording("", True)
            Button_Captcha.Text = PF.GetWording("Btn_Login", True)
            Button_Captcha.Tag = "btn_green"
            Button_Captcha.Visible = False

            Button_Op_Next.Text = Button_Captcha.Text
            Button_Op_Next.Tag = "Button_Captcha"
            Button_Op_Next.Visible = True
            Button_Op_Back.Text = ""
            Button_Op_Back.Tag = ""
            Button_Op_Back.Visible = False
            Panel_Op.Visible = True

            TextBox_Captcha.Text = ""
            Try
                If Not String.IsNullOrEmpty(InData("CaptchaURL")) Then
                    PictureBox_Captcha.ImageLocation = InData("CaptchaURL")
                    PictureBox_Captcha.Tag = InData
                End If
                PictureBox_Captcha.Refresh()
            Catch ex As Exception
                PF.debugLog2("LoginForm", "PictureBox_Captcha load CaptchaURL:" & PictureBox_Captcha.ImageLocation & " ERROR:" & ex.Message, LogLevel.Error)
            End Try


            SelPage = GetLoginTabIndex(LoginStepType.Captcha)
            If IO.File.Exists(PF.PicResxPath & "bg_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "bg_login.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.bg_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.bg_login
                End If
            End If
        ElseIf StepType = LoginStepType.Captcha_BeforeLogin_Backup Then
            Label_Captcha_Title.Text = PF.GetWording("otp.imagecode", True)
            Label_Captcha_text.Text = PF.GetWording("otp.enterbelow", True)
            ' The password row is shown only when InData carries a non-empty CaptchaURL_B_Had
            ' value. This key is read outside the Try block below.
            If String.IsNullOrEmpty(InData("CaptchaURL_B_Had")) Then
                Label_Captcha_PWD.Visible = False
                TextBox_Captcha_PWD.Visible = False
            Else
                Label_Captcha_PWD.Visible = True
                TextBox_Captcha_PWD.Visible = True
            End If

            Label_WatYouSee.Text = PF.GetWording("", True)
            Button_Captcha.Text = PF.GetWording("Btn_Login", True)
            Button_Captcha.Tag = "btn_green"
            Button_Captcha.Visible = False

            Button_Op_Next.Text = Button_Captcha.Text
            Button_Op_Next.Tag = "Button_Captcha"
            Button_Op_Next.Visible = True
            Button_Op_Back.Text = ""
            Button_Op_Back.Tag = ""
            Button_Op_Back.Visible = False
            Panel_Op.Visible = True

            TextBox_Captcha.Text = ""
            Try
                If Not String.IsNullOrEmpty(InData("CaptchaURL")) Then
                    PictureBox_Captcha.ImageLocation = InData("CaptchaURL")
                    PictureBox_Captcha.Tag = InData
                End If
                PictureBox_Captcha.Refresh()
            Catch ex As Exception
                PF.debugLog2("LoginForm", "PictureBox_Captcha load CaptchaURL:" & PictureBox_Captcha.ImageLocation & " ERROR:" & ex.Message, LogLevel.Error)
            End Try


            SelPage = GetLoginTabIndex(LoginStepType.Captcha)
            If IO.File.Exists(PF.PicResxPath & "bg_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "bg_login.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.bg_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.bg_login
                End If
            End If
        ElseIf StepType = LoginStepType.OpenIdReg Then
            ' In the OpenID registration step, the EULA link covers the whole label text.
            Label_OpenIdReg_title.Text = PF.GetWording("Open_ID_Verify", True)
            Label_OpenIdReg_UID.Text = PF.GetWording("Form_register_WebStorage_ID", True)
            Label_OpenIdReg_Email.Text = PF.GetWording("Open_ID_Tip_Email", True)
            Label_OpenIdReg_Country.Text = PF.GetWording("country_region", True)
            Label_OpenIdReg_Years.Text = PF.GetWording("date_of_birth", True)
            LinkLabel_OpenIdReg_EULA.Text = PF.GetWording("asuscloud_edm", True)


            LinkLabel_OpenIdReg_EULA.Links.Clear()
            LinkLabel_OpenIdReg_EULA.Links.Add(0, LinkLabel_OpenIdReg_EULA.Text.Length, "https://service.cloudstore.example/privacy/")
            ToolTip1.SetToolTip(PictureBox_OpenIDREG_Tip_Email, PF.GetWording("Open_ID_Tip_Email", True))

            ' Birth dates run from 100 years ago up to today, with a default of 16 years ago. Max
            ' is set first so the default value falls inside the range. When the current year is
            ' below 100, the lower bound is year 1 instead. For example, in year 50 the code adds
            ' -49 years.
            DateTimePicker_OpenIdReg_Years.MaxDate = Now
            If Now.Year < 100 Then
                DateTimePicker_OpenIdReg_Years.MinDate = Now.AddYears(-Now.Year + 1)
            Else
                DateTimePicker_OpenIdReg_Years.MinDate = Now.AddYears(-100)
            End If

            DateTimePicker_OpenIdReg_Years.Value = Now.AddYears(-16)

            Try
                ' The country list is fetched only when there is no successful cached result, that
                ' is, when the status is empty or not "0". A failed fetch is swallowed and keeps
                ' the old value.
                If String.IsNullOrEmpty(CountryInfoList.status) OrElse CountryInfoList.status <> "0" Then
                    CountryInfoList = SAPI.API_GetCountryInfoList
                End If
            Catch ex As Exception

            End Try
            ' A failed name lookup leaves an empty list, so the combo box ends up with no items
            ' but is still re-enabled.
            Dim _SortedList_CountryDisplayName As New SortedList
            Try
                _SortedList_CountryDisplayName = PF.GetCountryDisplayName(CountryInfoList.ListOfCountry)
            Catch ex As Exception
            End Try
            ' The lookup table is rebuilt in step with the combo items: each display name maps to
            ' key + "_" + the country entry. For example, key K with entry 13 is stored as "K_13".
            ' Items follow the SortedList order, which is by key.
            list_countryYear.Clear()
            ComboBox1_OpenIdReg_Country.Enabled = False
            ComboBox1_OpenIdReg_Country.Items.Clear()
            For Each itm As DictionaryEntry In _SortedList_CountryDisplayName
                Dim _key = itm.Key
                Dim _value = itm.Value
                ComboBox1_OpenIdReg_Country.Items.Add(_value)
                list_countryYear.Add(_value, _key & "_" & CountryInfoList.ListOfCountry(_key))
            Next
            ComboBox1_OpenIdReg_Country.Enabled = True
            ' The current Windows region is preselected by text in the form
            ' NativeName(DisplayName). This selects an item only when a display name has exactly
            ' that form.
            ComboBox1_OpenIdReg_Country.Text = System.Globalization.RegionInfo.CurrentRegion.NativeName & "(" & System.Globalization.RegionInfo.CurrentRegion.DisplayName & ")"

            Button_OpenIdReg_Next.Text = PF.GetWording("Button_Next", True)
            Button_CreateAccount.Tag = "btn_blue"
            Button_OpenIdReg_Back.Text = PF.GetWording("Button_Back", True)
            Button_Back.Tag = "btn_gray"

            Button_Op_Next.Text = Button_OpenIdReg_Next.Text
            Button_Op_Next.Tag = "Button_OpenIdReg_Next"
            Button_Op_Next.Visible = True
            Button_CountryYears_Back.Visible = False
            Button_Op_Back.Text = Button_OpenIdReg_Back.Text
            Button_Op_Back.Tag = "Button_OpenIdReg_Back"
            Button_Op_Back.Visible = True
            Panel_Op.Visible = True


            PictureBox_OpenIdReg_EMAILERR.Visible = False

            ' WechatOpen hides the email row and the email tip but still copies the user id into
            ' the hidden text box. GoogleOpen shows the email row and prefills it only when the id
            ' looks like an email. Other identity types change neither.
            If LoginRegByeOPENID_IdpType = ServerAPI.RestMember_Idp_Type.WechatOpen Then
                Label_OpenIdReg_Userid.Text = LoginRegByeOPENID_USERID
                Label_OpenIdReg_Email.Visible = False
                UTextBox_OpenIdReg_Userid.Visible = False
                PictureBox_OpenIDREG_Tip_Email.Visible = False

                UTextBox_OpenIdReg_Userid.Text = LoginRegByeOPENID_USERID
            ElseIf LoginRegByeOPENID_IdpType = ServerAPI.RestMember_Idp_Type.GoogleOpen Then
                Label_OpenIdReg_Userid.Text = LoginRegByeOPENID_USERID
                Label_OpenIdReg_Email.Visible = True
                If isEmail(LoginRegByeOPENID_USERID) Then
                    UTextBox_OpenIdReg_Userid.Text = LoginRegByeOPENID_USERID
                Else
                    UTextBox_OpenIdReg_Userid.Text = ""
                End If
            End If
            SelPage = GetLoginTabIndex(LoginStepType.OpenIdReg)
            ' The file checked here is bg_login, and the embedded fallback is client_login.
            If IO.File.Exists(PF.PicResxPath & "bg_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "bg_login.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.client_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.client_login
                End If
            End If

        ElseIf StepType = LoginStepType.ChcekCountryYears Then

            ' The country and birth date step repeats the OpenID registration setup, but with the
            ' date range wrapped in a Try and with separate controls. It also writes
            ' list_countryYear, so whichever of the two steps ran last owns that table.
            Label_CountryYears_Title.Text = PF.GetWording("join_briveria_cloud", True)
            Label_CountryYears_Des.Text = PF.GetWording("basic_information", True)
            Label_CountryYears_Country.Text = PF.GetWording("country_region", True)
            Label_CountryYears_Years.Text = PF.GetWording("date_of_birth", True)
            Label_CountryYears_Des2.Text = PF.GetWording("join_briveria", True)

            Try
                DateTimePicker_CountryYears_Years.MaxDate = Now
                If Now.Year < 100 Then
                    DateTimePicker_CountryYears_Years.MinDate = Now.AddYears(-Now.Year + 1)
                Else
                    DateTimePicker_CountryYears_Years.MinDate = Now.AddYears(-100)
                End If

                DateTimePicker_CountryYears_Years.Value = Now.AddYears(-16)
            Catch ex As Exception

            End Try

            Try
                If String.IsNullOrEmpty(CountryInfoList.status) OrElse CountryInfoList.status <> "0" Then
                    CountryInfoList = SAPI.API_GetCountryInfoList
                End If
            Catch ex As Exception

            End Try
            Dim _SortedList_CountryDisplayName As New SortedList
            Try
                _SortedList_CountryDisplayName = PF.GetCountryDisplayName(CountryInfoList.ListOfCountry)
            Catch ex As Exception
            End Try
            list_countryYear.Clear()
            ComboBox_CountryYears_Country.Enabled = False
            ComboBox_CountryYears_Country.Items.Clear()
            For Each itm As DictionaryEntry In _SortedList_CountryDisplayName
                Dim _key = itm.Key
                Dim _value = itm.Value
                ComboBox_CountryYears_Country.Items.Add(_value)
                list_countryYear.Add(_value, _key & "_" & CountryInfoList.ListOfCountry(_key))
            Next
            ComboBox_CountryYears_Country.Enabled = True
            ComboBox_CountryYears_Country.Text = System.Globalization.RegionInfo.CurrentRegion.NativeName & "(" & System.Globalization.RegionInfo.CurrentRegion.DisplayName & ")"

            Button_CountryYears_Next.Text = PF.GetWording("Button_Next", True)
            Button_CreateAccount.Tag = "btn_blue"
            Button_CountryYears_Back.Text = PF.GetWording("Button_Back", True)
            Button_Back.Tag = "btn_gray"
            Button_CountryYears_Next.Visible = False

            Button_Op_Next.Text = Button_CountryYears_Next.Text
            Button_Op_Next.Tag = "Button_CountryYears_Next"
            Button_Op_Next.Visible = True
            ' The shared Next button copies the enabled state of the hidden
            ' Button_CountryYears_Next only at the moment the step is shown.
            Button_Op_Next.Enabled = Button_CountryYears_Next.Enabled
            Button_CountryYears_Back.Visible = False
            Button_Op_Back.Text = Button_CountryYears_Back.Text
            Button_Op_Back.Tag = "Button_CountryYears_Back"
            Button_Op_Back.Visible = True
            Panel_Op.Visible = True

            SelPage = GetLoginTabIndex(LoginStepType.ChcekCountryYears)
            If IO.File.Exists(PF.PicResxPath & "awsstep1.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "awsstep1.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.client_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.client_login
                End If
            End If
        ElseIf StepType = LoginStepType.EDM Then


            ' The mailing-consent step is prefilled with the email typed as the new account ID.
            Label_EDM_Title.Text = PF.GetWording("join_briveria_cloud", True)
            Label_EDM_Des.Text = PF.GetWording("bonus_2gb_1", True)
            Label_EDM_DES1.Text = PF.GetWording("bonus_2gb_2", True)

            Label_EDM_Email.Text = PF.GetWording("email_address", True)

            Label_EDM_Asuscloud.Text = PF.GetWording("asuscloud_edm", True)
            Label_EDM_Briveria.Text = PF.GetWording("briveria_edm", True)


            UTextBox_EDM_Email.Text = TextBox_New_ID.Text

            Button_EDM_NEXT.Text = PF.GetWording("complete_registration", True)
            Button_EDM_NEXT.Tag = "btn_blue"
            Button_EDM_BACK.Text = PF.GetWording("Button_Back", True)
            Button_EDM_BACK.Tag = "btn_gray"
            Button_EDM_NEXT.Visible = False

            Button_Op_Next.Text = Button_EDM_NEXT.Text
            Button_Op_Next.Tag = "Button_EDM_NEXT"
            Button_Op_Next.Visible = True
            ' The shared Next button mirrors the hidden Button_EDM_NEXT enabled state as it is
            ' when the step is shown.
            Button_Op_Next.Enabled = Button_EDM_NEXT.Enabled
            Button_EDM_BACK.Visible = False
            Button_Op_Back.Text = Button_EDM_BACK.Text
            Button_Op_Back.Tag = "Button_EDM_BACK"
            Button_Op_Back.Visible = True
            Panel_Op.Visible = True

            SelPage = GetLoginTabIndex(LoginStepType.EDM)
            If IO.File.Exists(PF.PicResxPath & "awsstep3.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "awsstep3.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.client_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.client_login
                End If
            End If
        ElseIf StepType = LoginStepType.ConsentTerms Then


            ' The terms step and the privacy step below share one tab, one set of controls and the
            ' same Tag names. Only the title and description wording differ, and NowStep records
            ' which of the two is shown.
            Label_ConsentTerms_Title.Text = PF.GetWording("Guide_stepLogin_ArgeeTitle", True)
            Label_ConsentTerms_Des.Text = PF.GetWording("agree_to_use", True)

            Button_ConsentTerms_NEXT.Text = PF.GetWording("agree_with_terms", True)
            Button_ConsentTerms_BACK.Text = PF.GetWording("view_terms", True)
            Button_ConsentTerms_NEXT.Visible = False

            Button_Op_Next.Text = Button_ConsentTerms_NEXT.Text
            Button_Op_Next.Tag = "Button_ConsentTerms_NEXT"
            Button_Op_Next.Visible = True
            Button_Op_Next.Enabled = Button_ConsentTerms_NEXT.Enabled
            Button_ConsentTerms_BACK.Visible = False
            Button_Op_Back.Text = Button_ConsentTerms_BACK.Text
            Button_Op_Back.Tag = "Button_ConsentTerms_BACK"
            Button_Op_Back.Visible = True
            Panel_Op.Visible = True

            SelPage = GetLoginTabIndex(LoginStepType.ConsentTerms)
            If IO.File.Exists(PF.PicResxPath & "client_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "client_login.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.client_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.client_login
                End If
            End If
        ElseIf StepType = LoginStepType.PrivacyPolicy Then


            ' The privacy variant also sets style Tags on the two page buttons, which the terms
            ' variant leaves as they are.
            Label_ConsentTerms_Title.Text = PF.GetWording("privacy_policy", True)
            Label_ConsentTerms_Des.Text = PF.GetWording("agree_to_privacy", True)

            Button_ConsentTerms_NEXT.Text = PF.GetWording("agree_with_terms", True)
            Button_ConsentTerms_NEXT.Tag = "btn_blue"
            Button_ConsentTerms_BACK.Text = PF.GetWording("view_terms", True)
            Button_ConsentTerms_BACK.Tag = "btn_gray"
            Button_ConsentTerms_NEXT.Visible = False

            Button_Op_Next.Text = Button_ConsentTerms_NEXT.Text
            Button_Op_Next.Tag = "Button_ConsentTerms_NEXT"
            Button_Op_Next.Visible = True
            Button_Op_Next.Enabled = Button_ConsentTerms_NEXT.Enabled
            Button_ConsentTerms_BACK.Visible = False
            Button_Op_Back.Text = Button_ConsentTerms_BACK.Text
            Button_Op_Back.Tag = "Button_ConsentTerms_BACK"
            Button_Op_Back.Visible = True
            Panel_Op.Visible = True

            SelPage = GetLoginTabIndex(LoginStepType.ConsentTerms)
            If IO.File.Exists(PF.PicResxPath & "client_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "client_login.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.client_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.client_login
                End If
            End If
        ElseIf StepType = LoginStepType.CreateAccount Then
            ' The account creation step.
            Label_CreateAccount_Title.Text = PF.GetWording("join_briveria_cloud", True)
            Label_CreateAccount_Des.Text = PF.GetWording("account_information", True)
            Label_CreateAccount_ASUSID.Text = PF.GetWording("email_address", True)
            Label_CreateAccount_Password.Text = PF.GetWording("Guide_stepLogin_password", True)
            Label_CreateAccount_CPassword.Text = PF.GetWording("confirm_pwd", True)
            TextBox_New_ID.TipText = PF.GetWording("email_as_id", True)
            TextBox_New_PWD.TipText = PF.GetWording("input_hint_password", True)
            TextBox_New_PWDC.TipText = PF.GetWording("enter_pwd_again", True)

            ' The privacy wording marks the link with two percent signs. Both indexes are taken
            ' before the signs are stripped from the text.
            Dim _S As String = ""
            _S = ""
            _S = PF.GetWording("privacy_policy_asuscloud", True)
            Dim _F = _S.IndexOf("%")
            Dim _T = _S.IndexOf("%", _F + 1)
            _S = _S.Replace("%", "")

            LinkLabel_EULA.Links.Clear()
            LinkLabel_EULA.Text = _S
            ' The link starts one character after the first "%" index and runs _T - _F - 3
            ' characters, measured on the stripped text. For example, markers at 4 and 20 give a
            ' link from 5 that is 13 characters long. Without both markers no link is added.
            If _T > _F + 3 Then
                LinkLabel_EULA.Links.Add(_F + 1, _T - _F - 3, "https://service.cloudstore.example/privacy/")
            End If
            LinkLabel_EULA.Text = LinkLabel_EULA.Text.Replace("%", "")

            _S = ""
            _S = PF.GetWording("privacy_policy_briveria", True)
            ' The second privacy link has no length check. With fewer than two percent signs the
            ' length works out negative, so Links.Add throws and the Catch leaves the text shown
            ' without a link.
            Try
                _F = _S.IndexOf("%")
                _T = _S.IndexOf("%", _F + 1)
                _S = _S.Replace("%", "")
                LinkLabel_EULA_BRIVERIA.Links.Clear()
                LinkLabel_EULA_BRIVERIA.Text = _S
                LinkLabel_EULA_BRIVERIA.Links.Add(_F + 1, _T - _F - 3, PF.GetWording("briveria_privacy_link", True))
            Catch ex As Exception

            End Try

            LinkLabel_EULA_BRIVERIA.Text = LinkLabel_EULA_BRIVERIA.Text.Replace("%", "")

            Button_CreateAccount.Text = PF.GetWording("Button_Next", True)
            Button_CreateAccount.Tag = "btn_blue"
            Button_Back.Text = PF.GetWording("Button_Back", True)
            Button_Back.Tag = "btn_gray"

            ToolTip1.SetToolTip(PictureBox_AWSID_Help, PF.GetWording("Guide_stepLogin_username_whatis", True))
            ' The confirm-password field and both agreement boxes are reset on every visit.
            ' Change_Button_CreateAccount runs after the reset, so it sees the boxes unchecked.
            TextBox_New_PWDC.Text = ""
            CheckBox_I_Agree.Checked = False
            CheckBox_I_Agree_BRIVERIA.Checked = False
            Change_Button_CreateAccount()
            ' Password rows are shown only for ordinary registration, not when registering through
            ' OpenID.
            If Not LoginRegByeOPENID Then
                Label_CreateAccount_Password.Visible = True
                TextBox_New_PWD.Visible = True
                Label_CreateAccount_CPassword.Visible = True
                TextBox_New_PWDC.Visible = True

                TextBox_New_ID.Enabled = True
                ' The confirm field was just emptied, so this really tests the ID and password.
                ' With both empty, every error marker is hidden. Otherwise, for example when
                ' coming back from the email step with an ID filled in, CheckUid re-checks the
                ' entries.
                If TextBox_New_ID.Text = "" AndAlso TextBox_New_PWD.Text = "" AndAlso TextBox_New_PWDC.Text = "" Then
                    PictureBox_ID_Err.Visible = False
                    Label_CreateAccount_ASUSID_E.Visible = False

                    PictureBox_PWD_Err.Visible = False
                    Label_CreateAccount_Password_E.Visible = False

                    PictureBox_CPWD_Err.Visible = False
                Else
                    CheckUid()
                End If
            End If


            Button_CreateAccount.Visible = False

            Button_Op_Next.Text = Button_CreateAccount.Text
            Button_Op_Next.Tag = "Button_CreateAccount"
            Button_Op_Next.Visible = True
            ' This copies the enabled state after Change_Button_CreateAccount and CheckUid have
            ' run, so their result reaches the shared Next button.
            Button_Op_Next.Enabled = Button_CreateAccount.Enabled
            Button_Back.Visible = False
            Button_Op_Back.Text = Button_Back.Text
            Button_Op_Back.Tag = "Button_Back"
            Button_Op_Back.Visible = True
            Panel_Op.Visible = True

            SelPage = GetLoginTabIndex(LoginStepType.CreateAccount)
            If IO.File.Exists(PF.PicResxPath & "awsstep2.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "awsstep2.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.client_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.client_login
                End If
            End If
        ElseIf StepType = LoginStepType.ForgotPassword Then
            ' The forgot-password page reuses the gateway URL typed in the InputSG step when there
            ' is one. Otherwise its box keeps its earlier text.
            Label_FPwd_Title.Text = PF.GetWording("forgot_password_button", True)
            Label_FPwd_SGUrl.Text = PF.GetWording("Form_login_serviceURL", True)
            Label_FPwd_Des.Text = PF.GetWording("forgot_password_service_url", True)
            If Not String.IsNullOrEmpty(TextBox_InputSG_SGurl.Text) Then
                TextBox_FPwd_SGUrl.Text = TextBox_InputSG_SGurl.Text
            End If

            SelPage = GetLoginTabIndex(LoginStepType.ForgotPassword)

            Button_Op_Next.Text = PF.GetWording("Btn_confirm", True)
            Button_Op_Next.Tag = "Button_ForgotPassword_GO"
            Button_Op_Next.Visible = True
            Button_Op_Back.Text = PF.GetWording("Btn_back", True)
            Button_Op_Back.Tag = "Button_ForgotPassword_BACK"
            Button_Op_Back.Visible = True
            If IO.File.Exists(PF.PicResxPath & "client_login.png") Then
                SelPage.BackgroundImageLayout = ImageLayout.Stretch
                SelPage.BackgroundImage = PF.FileToImageResx(PF.PicResxPath & "client_login.png")
            Else
                If SelPage.BackgroundImage IsNot My.Resources.Resources.client_login Then
                    SelPage.BackgroundImageLayout = ImageLayout.Stretch
                    SelPage.BackgroundImage = My.Resources.client_login
                End If
            End If
        End If
        ' Every branch that reaches this point has set SelPage, so the tab switch happens once,
        ' after the page is fully filled.
        TabControl_Login.SelectedTab = SelPage

        ' The tab control is made visible only after the right tab is selected.
        TabControl_Login.Visible = True
    End Sub

End Class
End Namespace
