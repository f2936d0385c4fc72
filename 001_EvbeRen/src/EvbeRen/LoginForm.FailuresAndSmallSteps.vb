Imports System.Collections.Specialized

Namespace EvbeRen
Partial Public Class LoginForm

    ''' <summary>
    ''' Routes a failed token request to the step or message its status calls for, as
    ''' LoginTimer_Tick does for the silent check: OTP, captcha (B with its validate ID), unlock,
    ''' MFA, consent terms (284) and privacy policy (285), the mail confirmation, else the
    ''' sign-in failure message.
    ''' </summary>
    Private Sub LoginFailHandle(ByVal inRTR As RequestToken_Return)
        Dim data As New NameValueCollection
        Select Case inRTR.RequestToken_Status
            Case ServerAPI_AAA.RequestTokenStatus.OTP
                ' Asked again on the OTP step itself, the code given was wrong.
                Label_ReEnter.Visible = (NowStep = LoginStepType.OTP)
                ShowLoginStep(LoginStepType.OTP, Nothing)
            Case ServerAPI_AAA.RequestTokenStatus.Captcha, ServerAPI_AAA.RequestTokenStatus.CaptchaB
                data.Add("CaptchaURL", inRTR.Captcha_Url)
                If inRTR.RequestToken_Status = ServerAPI_AAA.RequestTokenStatus.CaptchaB Then
                    data.Add("CaptchaURL_B", inRTR.validateid)
                    data.Add("CaptchaURL_B_Had", inRTR.validateid)
                End If
                ShowLoginStep(LoginStepType.Captcha, data)
            Case ServerAPI_AAA.RequestTokenStatus.NeedUnlock
                Label_OPT_Lock.Visible = True
                LinkLabel_Unlock.Visible = True
            Case ServerAPI_AAA.RequestTokenStatus.AAA_MFA_check
                data.Add("MFA_ID", inRTR.validateid)
                data.Add("UID", If(String.IsNullOrEmpty(inRTR.UID), TextBox_ID.Text, inRTR.UID))
                ShowLoginStep(LoginStepType.MFA, data)
            Case ServerAPI_AAA.RequestTokenStatus.ConsentTermsNotUpdated
                ShowLoginStep(LoginStepType.ConsentTerms, Nothing)
            Case ServerAPI_AAA.RequestTokenStatus.PrivacyPolicyNotUpdated
                ShowLoginStep(LoginStepType.PrivacyPolicy, Nothing)
            Case ServerAPI_AAA.RequestTokenStatus.WaitCheckEmail
                Using f As New Form_ReSendEmail With {.SAPI = SAPI, .Email = TextBox_ID.Text.Trim, .strTitle = Me.Text,
                    .strText = PF.GetWording("Form_remind_verification_welcome_title", True), .strSendEmail = PF.GetWording("Form_remind_verification_resend", True),
                    .strOK = PF.GetWording("Btn_confirm", True), .EmailHadSend = PF.GetWording("Form_remind_verification_resend_ok", True), .EmailHadSendFail = PF.GetWording("connection_failed__please_try_again_later", True)}
                    f.ShowDialog()
                End Using
            Case ServerAPI_AAA.RequestTokenStatus.No_Network, ServerAPI_AAA.RequestTokenStatus.SG_Connection_Err, ServerAPI_AAA.RequestTokenStatus.GetServicegateway_Error
                MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), MsgBoxStyle.OkOnly, Me.Text)
            Case Else
                If inRTR.status = "284" Then
                    ShowLoginStep(LoginStepType.ConsentTerms, Nothing)
                ElseIf inRTR.status = "285" Then
                    ShowLoginStep(LoginStepType.PrivacyPolicy, Nothing)
                Else
                    MsgBox(PF.GetWording("FormLogin_msg_Loginfail_IDandPW", True), MsgBoxStyle.OkOnly, Me.Text)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Runs the private cloud's OpenID sign-in page (OpenIDLoginUrl), following its redirects, and
    ''' cuts the reply XML out of the address between AWSSTART and AWSEND, as
    ''' WebBrowser_OpenID_Navigated does with the page's address.
    ''' </summary>
    Private Function EduCaseOpenidLogin() As EduCaseOpenidLogin_Reyurn
        Dim rv As New EduCaseOpenidLogin_Reyurn With {.status = "1", .returnXML = "", .errorMSG = ""}
        Try
            Dim url As String = OpenIDLoginUrl
            For i As Integer = 1 To 10
                Dim start As Integer = url.IndexOf("AWSSTART")
                If start >= 0 AndAlso url.IndexOf("AWSEND") > start AndAlso url.IndexOf("AWSSTART%23sAWSEND") < 0 Then
                    Dim urlXML As String = System.Web.HttpUtility.UrlDecode(url)
                    rv.returnXML = urlXML.Substring(urlXML.IndexOf("AWSSTART") + 8, urlXML.IndexOf("AWSEND") - urlXML.IndexOf("AWSSTART") - 8)
                    rv.status = "0"
                    Exit For
                End If
                Dim req As Net.HttpWebRequest = CType(Net.WebRequest.Create(url), Net.HttpWebRequest)
                req.AllowAutoRedirect = False
                Using resp As Net.HttpWebResponse = CType(req.GetResponse(), Net.HttpWebResponse)
                    If String.IsNullOrEmpty(resp.Headers("Location")) Then Exit For
                    url = New Uri(New Uri(url), resp.Headers("Location")).AbsoluteUri
                End Using
            Next
        Catch ex As Exception
            rv.errorMSG = ex.Message
        End Try
        Return rv
    End Function

    ''' <summary>Whether the typed gateway URL is remembered (setting SGURLRem).</summary>
    Private Sub CheckBox_InputSG_RemSG_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_InputSG_RemSG.CheckedChanged
        PF.Get_SG_URL_Rem = CheckBox_InputSG_RemSG.Checked
    End Sub

    ''' <summary>
    ''' Takes the typed gateway URL for this sign-in, keeps it in the registry when it is to be
    ''' remembered (the InputSG step reads it back from there), and goes on to the Login step.
    ''' </summary>
    Private Sub Button_InputSG_Next_Click(sender As Object, e As EventArgs) Handles Button_InputSG_Next.Click
        PF.PrivateClientUserInputSG_Url = TextBox_InputSG_SGurl.Text.Trim
        SAPI.ServiceGatewayURL = PF.PrivateClientUserInputSG_Url
        If CheckBox_InputSG_RemSG.Checked Then
            PF.RegkeyServiceGatewayURL = PF.PrivateClientUserInputSG_Url
        End If
        ShowLoginStep(LoginStepType.Login, Nothing)
    End Sub

    Private Sub LinkLabel_Login_ForgotPwd_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_Login_ForgotPwd.LinkClicked
        ShowLoginStep(LoginStepType.ForgotPassword, Nothing)
    End Sub

    ''' <summary>Opens the recovery page of the gateway in the box, as LinkLabel_ForgotPWD_LinkClicked derives it.</summary>
    Private Sub Button_ForgotPassword_GO_Click(sender As Object, e As EventArgs) Handles Button_ForgotPassword_GO.Click
        OpenUrl(TextBox_FPwd_SGUrl.Text.Trim.Replace("/sg/", "/navigate/a/#/password/forget"), False)
    End Sub

    Private Sub Button_ForgotPassword_BACK_Click(sender As Object, e As EventArgs) Handles Button_ForgotPassword_BACK.Click
        ShowLoginStep(LoginStepType.Login, Nothing)
    End Sub

    Private Sub Panel_HadID_MouseClick(sender As Object, e As MouseEventArgs) Handles Panel_HadID.MouseClick
        RadioButton_HadID.Checked = True
    End Sub

    Private Sub Panel_NotHave_MouseClick(sender As Object, e As MouseEventArgs) Handles Panel_NotHave.MouseClick
        RadioButton_NotHave.Checked = True
    End Sub

    ''' <summary>
    ''' The user agrees to the new terms or privacy policy: the sign-in is made again with the ID
    ''' and password of the step (Load fills them when the tray opens this step). An image code it
    ''' asks for is shown on the Login step with that step's Next/Back.
    ''' </summary>
    Private Sub Button_ConsentTerms_NEXT_Click(sender As Object, e As EventArgs) Handles Button_ConsentTerms_NEXT.Click
        UID = TextBox_ID.Text.Trim
        PWD = TextBox_Password.Text.Trim
        Login(False, True)
        If NowStep = LoginStepType.Captcha Then
            Button_Op_Next.Text = Button_Login.Text
            Button_Op_Next.Tag = "Button_Login"
            Button_Op_Back.Text = Button_Login_Back.Text
            Button_Op_Back.Tag = "Button_Login_Back"
        End If
    End Sub

    ''' <summary>"view_terms": opens the terms page in the browser.</summary>
    Private Sub Button_ConsentTerms_BACK_Click(sender As Object, e As EventArgs) Handles Button_ConsentTerms_BACK.Click
        OpenUrl("https://service.cloudstore.example/privacy/", False)
    End Sub

    ''' <summary>
    ''' Registers the account of the CreateAccount step with the country and birthday of the first
    ''' step and the EDM opt-ins; on statuses 3 and 256 once more without the hardware data. A new
    ''' account goes to the Login step with its ID and password, which signs it in.
    ''' </summary>
    Private Sub Button_EDM_NEXT_Click(sender As Object, e As EventArgs) Handles Button_EDM_NEXT.Click
        Button_EDM_NEXT.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Dim hw As New ServerAPI.NewRegister_Provison With {.IgnoreHardwareData = False, .clienttype = "0", .clientversion = PF.ClientVersion, .mac = "MAC_ADDR_NA"}
        Dim info As New ServerAPI.NewRegister_UserInfo With {.isnewssubscribed = CheckBox_EDM_Asuscloud.Checked, .isEdmforBriveria = CheckBox_EDM_Briveria.Checked,
            .birthday = DateTimePicker_CountryYears_Years.Value.ToString("yyyy-MM-dd"), .country = ""}
        If list_countryYear.ContainsKey(ComboBox_CountryYears_Country.Text) Then
            info.country = CStr(list_countryYear(ComboBox_CountryYears_Country.Text)).Split("_"c)(0)
        End If
        Dim rv As ServerAPI.NewRegister_Return = SAPI.API_NewRegister(hw, PF.LanguageSetForServer, TextBox_New_ID.Text.Trim, TextBox_New_PWD.Text.Trim, info)
        If rv.stratus = "3" OrElse rv.stratus = "256" Then
            hw.IgnoreHardwareData = True
            rv = SAPI.API_NewRegister(hw, PF.LanguageSetForServer, TextBox_New_ID.Text.Trim, TextBox_New_PWD.Text.Trim, info)
        End If
        Me.Cursor = Cursors.Default
        Button_EDM_NEXT.Enabled = True
        RegisterMsgbox(rv.stratus)
        If rv.stratus = "0" Then
            TextBox_ID.Text = TextBox_New_ID.Text.Trim
            TextBox_Password.Text = TextBox_New_PWD.Text
            ShowLoginStep(LoginStepType.Login, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Posts a JSON object of name/value pairs to the service gateway's MFA call and returns the
    ''' reply's fields; "status" is "" when there was no reply.
    ''' </summary>
    Private Function MFA_Post(ByVal action As String, ByVal ParamArray fields() As String) As Newtonsoft.Json.Linq.JObject
        Dim body As New Newtonsoft.Json.Linq.JObject
        For i As Integer = 0 To fields.Length - 2 Step 2
            body(fields(i)) = fields(i + 1)
        Next
        Try
            Using wc As New Net.WebClient
                wc.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
                Return Newtonsoft.Json.Linq.JObject.Parse(wc.UploadString(SAPI.ServiceGatewayURL & "/mfa/" & action & "/", body.ToString))
            End Using
        Catch ex As Exception
            PF.debugLog2("LoginForm", "MFA " & action & ":" & ex.Message, PublicFunction.LogLevel.Error)
            Return New Newtonsoft.Json.Linq.JObject From {{"status", ""}}
        End Try
    End Function

    ''' <summary>Asks for a one-time ticket by mail for this device's sign-in, then shows the step that takes it.</summary>
    Private Sub Button_MFA_OK_Click(sender As Object, e As EventArgs) Handles Button_MFA_OK.Click
        Dim r = MFA_Post("ticket", "uid", TextBox_ID.Text.Trim, "validateid", RTR.validateid)
        Dim d As New MFA_TicketDelivery With {.status = CStr(r("status")), .UID = CStr(r("UID")), .target = CStr(r("target"))}
        If d.status <> "0" Then
            MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        Dim data As New NameValueCollection
        data.Add("midwayToken", CStr(r("midwayToken")))
        data.Add("target", d.target)
        data.Add("expiryDttmMillis", CStr(r("expiryDttmMillis")))
        TextBox_MFA2_onetimeTicket.Text = ""
        ShowLoginStep(LoginStepType.MFA2, data)
    End Sub

    ''' <summary>Opened by the tray ("slientlogin") it closes with Cancel; otherwise back to Login.</summary>
    Private Sub Button_MFA_Cancel_Click(sender As Object, e As EventArgs) Handles Button_MFA_Cancel.Click
        If CStr(Button_MFA_OK.Tag) = "slientlogin" Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Else
            ShowLoginStep(LoginStepType.Login, Nothing)
        End If
    End Sub

    ''' <summary>Sends the one-time ticket with the midway token; once it is verified the sign-in is made again.</summary>
    Private Sub Button_MFA2_OK_Click(sender As Object, e As EventArgs) Handles Button_MFA2_OK.Click
        Dim r = MFA_Post("verify", "midwayToken", CStr(Label_MFA2_Text1.Tag), "onetimeTicket", TextBox_MFA2_onetimeTicket.Text.Trim)
        If CStr(r("status")) <> "0" Then
            MsgBox(PF.GetWording("otp.authfail", True), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        Timer_MFA2_TimeCount.Stop()
        UID = TextBox_ID.Text.Trim
        PWD = TextBox_Password.Text.Trim
        Login(False, True)
    End Sub

    Private Sub Button_MFA2_Cancel_Click(sender As Object, e As EventArgs) Handles Button_MFA2_Cancel.Click
        Timer_MFA2_TimeCount.Stop()
        Dim data As New NameValueCollection
        data.Add("MFA_ID", RTR.validateid)
        data.Add("UID", TextBox_ID.Text.Trim)
        ShowLoginStep(LoginStepType.MFA, data)
    End Sub

    ''' <summary>Stops waiting for the browser's OpenID sign-in and goes back to the step it came from.</summary>
    Private Sub Button_Wait_OpenID_Login_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Wait_OpenID_Login_Cancel.Click
        Timer_OPENID.Stop()
        Timer_OPENID_CheckServer.Stop()
        OPENID_CheckServer_State = ""
        OPENID_CheckServer_Q.Clear()
        Panel_Wait_OpenID_Login.Visible = False
        ShowLoginStep(OPENID_FromStep, Nothing)
    End Sub

    Private Sub Button_OpenIdReg_Back_Click(sender As Object, e As EventArgs) Handles Button_OpenIdReg_Back.Click
        LoginRegByeOPENID = False
        ShowLoginStep(LoginStepType.BeforeLogin, Nothing)
    End Sub
End Class
End Namespace
