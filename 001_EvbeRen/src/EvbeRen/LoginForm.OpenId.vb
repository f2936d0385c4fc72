Imports System.Web
Imports weldeBex
Imports weldeBex.ServerAPI

Namespace EvbeRen
Partial Public Class LoginForm

    ''' <summary>The step the Google / Facebook sign-in was started from, and whether it signs in or registers.</summary>
    Private OPENID_FromStep As LoginStepType = LoginStepType.None
    Private OPENID_AT As OPENID_Login_AT = OPENID_Login_AT.Login
    Private ReadOnly OPENID_WebView As New LoginWebView

    ''' <summary>
    ''' The page Keycloak sends the browser back to: the close page, carrying the client's own
    ''' address. The wait asks that page for the code it was given under the sign-in's state.
    ''' </summary>
    Private ReadOnly Property OPENID_Redirect As String
        Get
            Return Url_redirect_omniutilsa & HttpUtility.UrlEncode(Url_redirect)
        End Get
    End Property

    ''' <summary>
    ''' Google / Facebook on the sign-in and registration steps: opens the Keycloak sign-in page
    ''' with the provider's hint and a new state, and waits over the step for its result.
    ''' </summary>
    Private Sub Button_OpenID_Click(sender As Object, e As EventArgs) Handles Button_Login_Google.Click, Button_Login_FB.Click, Button_Google_Login.Click, Button_FB_Login.Click, Button_Reg_Google.Click, Button_Reg_FB.Click
        Dim fb As Boolean = sender Is Button_Login_FB OrElse sender Is Button_FB_Login OrElse sender Is Button_Reg_FB
        IdpType = If(fb, RestMember_Idp_Type.facebook, RestMember_Idp_Type.google)
        OPENID_AT = If(sender Is Button_Reg_Google OrElse sender Is Button_Reg_FB, OPENID_Login_AT.Reg, OPENID_Login_AT.Login)
        OPENID_FromStep = NowStep
        Url_keycloak = PF.Keycloak_URL
        If PF.Keycloak_ClientID <> "" Then client_ID = PF.Keycloak_ClientID
        OPENID_CheckServer_State = Guid.NewGuid().ToString("N")
        OPENID_WebView.init(Url_keycloak, client_secret, client_ID, OPENID_Redirect, IdpType, OPENID_CheckServer_State, SAPI)
        Dim url As String = OPENID_WebView.GetKeycloakAuthUrl(Url_keycloak, IdpType, OPENID_CheckServer_State, OPENID_Redirect, client_ID)
        ' Where no browser opens, a person opens the address from the log.
        PF.debugLog2("LoginForm", "OpenID sign-in page:" & url, PublicFunction.LogLevel.Info)
        OpenUrl(url, False)

        ' One check a second, two minutes long; each check moves the bar one step.
        OPENID_CheckServer_Q.Clear()
        For i As Integer = 1 To 120
            OPENID_CheckServer_Q.Enqueue(i)
        Next
        PictureBox_Wait_OpenID_Login.BackgroundImage = If(fb, My.Resources.fb_3x, My.Resources.google_3x)
        ProgressBar_Openid.Visible = True
        Label_Wait_OpenID_Login.Visible = False
        TabControl_Login.SelectedTab.Controls.Add(Panel_Wait_OpenID_Login)
        Panel_Wait_OpenID_Login.Location = New Point((Panel_Wait_OpenID_Login.Parent.Width - Panel_Wait_OpenID_Login.Width) \ 2, (Panel_Wait_OpenID_Login.Parent.Height - Panel_Wait_OpenID_Login.Height) \ 2)
        Panel_Wait_OpenID_Login.Visible = True
        Panel_Wait_OpenID_Login.BringToFront()
        Timer_OPENID_CheckServer.Interval = 1000
        Timer_OPENID_CheckServer.Start()
    End Sub

    ''' <summary>
    ''' Asks for the code under the state. Once it is there the wait ends and the code is traded for
    ''' the Keycloak token; when the wait runs out the panel says so and goes back a moment later.
    ''' </summary>
    Private Sub Timer_OPENID_CheckServer_Tick(sender As Object, e As EventArgs) Handles Timer_OPENID_CheckServer.Tick
        If OPENID_CheckServer_Q.Count = 0 Then
            Timer_OPENID_CheckServer.Stop()
            ProgressBar_Openid.Visible = False
            Label_Wait_OpenID_Login.Visible = True
            Timer_OPENID.Interval = 3000
            Timer_OPENID.Start()
            Exit Sub
        End If
        ProgressBar_Openid.Value = OPENID_CheckServer_Q.Dequeue() Mod (ProgressBar_Openid.Maximum + 1)
        Dim code As String = PF.SimplyGet(Url_redirect_omniutilsa.Split("?"c)(0) & "?state=" & OPENID_CheckServer_State).Trim
        If code = "" Then Exit Sub

        Timer_OPENID_CheckServer.Stop()
        Panel_Wait_OpenID_Login.Visible = False
        KeycloakR = OPENID_WebView.KeyCloak_OpenIDLogin(Url_keycloak, code, client_ID, client_secret, OPENID_Redirect)
        LoginRegByeOPENID_IdpType = IdpType
        LoginRegByeOPENID_USERID = KeycloakR.UserInfo.email
        If OPENID_AT = OPENID_Login_AT.Reg AndAlso KeycloakR.status = "0" Then
            OPENID_Finish(New OPENID_LoginAction_Return With {.status = OPENID_LoginAction_Status.Fail_RestMemberUserstate})
        Else
            OPENID_Finish(OPENID_LoginAction(OPENID_Login_AT.Login))
        End If
    End Sub

    Private Sub Timer_OPENID_Tick(sender As Object, e As EventArgs) Handles Timer_OPENID.Tick
        Button_Wait_OpenID_Login_Cancel_Click(Button_Wait_OpenID_Login_Cancel, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Signs in to the service with the Keycloak token: the portal's sign-in (registering first on
    ''' the OpenIdReg step) gives a refresh ticket, with which the gateway gives the session token.
    ''' </summary>
    Private Function OPENID_LoginAction(ByVal at As OPENID_Login_AT) As OPENID_LoginAction_Return
        Dim r As New OPENID_LoginAction_Return With {.status = OPENID_LoginAction_Status.Fail_Keycloak}
        If KeycloakR.status <> "0" Then Return r
        LoginRegByeOPENID = True
        Dim country As String = ""
        If at = OPENID_Login_AT.Reg AndAlso list_countryYear.ContainsKey(ComboBox1_OpenIdReg_Country.Text) Then
            country = CStr(list_countryYear(ComboBox1_OpenIdReg_Country.Text)).Split("_"c)(0)
        End If
        r.SP_Return = SAPI.API_RestMemberLogin(LoginRegByeOPENID_USERID, Url_keycloak, KeycloakR.ToeknInfo.access_token, at = OPENID_Login_AT.Reg, country, DateTimePicker_OpenIdReg_Years.Value.ToString("yyyy-MM-dd"))
        If r.SP_Return.status <> "0" Then
            r.status = If(at = OPENID_Login_AT.Reg, OPENID_LoginAction_Status.RegFail, If(r.SP_Return.status = "7", OPENID_LoginAction_Status.Fail_RestMemberUserstate, OPENID_LoginAction_Status.Fail_General))
            Return r
        End If

        ' Signed in, ServerAPI keeps a new refresh ticket, with which the next start signs in.
        UID = r.SP_Return.userid
        PWD = ""
        SAPI.NowUserID = UID
        SAPI.NowUserPassword = r.SP_Return.refreshticket
        PF.OpenID2_UserLoginOpenId = True
        PF.NATT_LoginMode = PublicFunction.NATT_Login_Mode.KeyCloak_Login
        PF.SetBusiness_IsBusinessAccount(False)
        SAPI.isFromPanel = True
        TokenWatcher_Init()
        r.SG_Return = SAPI.API_RequestToken4(r.SP_Return.refreshticket)
        RTR = r.SG_Return
        r.status = If(RTR.RequestToken_Status = 0, OPENID_LoginAction_Status.OK, OPENID_LoginAction_Status.Fail_General)
        Return r
    End Function

    ''' <summary>Where each result leads: signed in, the OpenIdReg step, or a message and the step the sign-in came from.</summary>
    Private Sub OPENID_Finish(ByVal r As OPENID_LoginAction_Return)
        Select Case r.status
            Case OPENID_LoginAction_Status.OK
                ActionAfterLoginOK(True)
            Case OPENID_LoginAction_Status.Fail_RestMemberUserstate
                LoginRegByeOPENID = True
                Label_OpenIdReg_Userid.Text = LoginRegByeOPENID_USERID
                UTextBox_OpenIdReg_Userid.Text = LoginRegByeOPENID_USERID
                CheckBox_OpenIdReg_EULA.Checked = False
                ShowLoginStep(LoginStepType.OpenIdReg, Nothing)
            Case OPENID_LoginAction_Status.RegFail
                RegisterMsgbox(r.SP_Return.status)
            Case Else
                If r.SG_Return.RequestToken_Status <> 0 AndAlso r.SP_Return.status = "0" Then
                    LoginFailHandle(r.SG_Return)
                Else
                    MsgBox(PF.GetWording("FormLogin_msg_Loginfail_IDandPW", True), MsgBoxStyle.OkOnly, Me.Text)
                    ShowLoginStep(OPENID_FromStep, Nothing)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The OpenIdReg step's Next: the e-mail address and the agreement as the step shows them, then
    ''' the account is registered with the Keycloak token and signed in.
    ''' </summary>
    Private Sub Button_OpenIdReg_Next_Click(sender As Object, e As EventArgs) Handles Button_OpenIdReg_Next.Click
        PictureBox_OpenIdReg_EMAILERR.Visible = Not isEmail(UTextBox_OpenIdReg_Userid.Text.Trim)
        If PictureBox_OpenIdReg_EMAILERR.Visible Then
            MsgBox(PF.GetWording("FormSetAccountInfo_emailMsg", True), , Me.Text)
        ElseIf Not CheckBox_OpenIdReg_EULA.Checked Then
            MsgBox(PF.GetWording("form_already_read_EULA_yet", True), , Me.Text)
        Else
            LoginRegByeOPENID_USERID = UTextBox_OpenIdReg_Userid.Text.Trim
            Me.Cursor = Cursors.WaitCursor
            OPENID_Finish(OPENID_LoginAction(OPENID_Login_AT.Reg))
            Me.Cursor = Cursors.Default
        End If
    End Sub

End Class
End Namespace
