' Runs the login form's startup and its first session check. The Load handler hides the tab
' headers so the tab control acts as a page switcher, and creates PF and SAPI if they are missing.
' It then either opens the step named by OpenShowStepType directly or starts a 500 ms timer. The
' tick runs once and either closes the form with OK or requests a token and turns its status into
' a login step. CloseFlag is shared with FormClosing, which turns any close this code did not flag
' into Cancel.
Imports System.IO
Imports System.Web
Imports weldeBex
Imports weldeBex.ServerAPI_AAA

Namespace EvbeRen
Partial Public Class LoginForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Load writes to this and the MFA branch reads UID and validateid from it, so SET_RTR has to
    ''' be called before the form loads. The tick replaces it with each new token result.
    ''' </summary>
    Dim RTR As RequestToken_Return
    Private Sub LoginForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me.UseWaitCursor = False
        ' The session check must not tick on a closed form.
        If LoginTimer IsNot Nothing Then LoginTimer.Stop()
        ' Only the paths that set CloseFlag first end with OK, so the caller can tell a completed
        ' login from the user closing the window.
        If CloseFlag = False Then
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub
    Public Sub SET_RTR(ByVal inRTR As RequestToken_Return)
        RTR = inRTR
    End Sub
    ''' <summary>
    ''' This is created only in Load's fallback branch and stays Nothing when a step is opened
    ''' directly, which is why FormClosing checks it before stopping it.
    ''' </summary>
    Private WithEvents LoginTimer As Windows.Forms.Timer
    Private Sub LoginForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The form starts collapsed; LoginFromSizeSet later grows it to its scaled size.
        Me.Width = 0
        Me.Height = 0
        RTR.status = ServerAPI_AAA.RequestTokenStatus.Fail

        ' The negative offset, flat fixed buttons and one-pixel item height push the tab strip out
        ' of view, so pages change only through code.
        TabControl_Login.Location = New Point(-3, -22)
        TabControl_Login.Appearance = TabAppearance.FlatButtons
        TabControl_Login.SizeMode = TabSizeMode.Fixed
        TabControl_Login.ItemSize = New Size(0, 1)
        Try
            ' Exceptions here are swallowed, so PF keeps whatever value it had before.
            If PF Is Nothing Then
                PF = PublicFunction.GetPF(CStr(200809170900L), Application.StartupPath)
            End If
        Catch ex As Exception
        End Try
        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)
        Try
            If SAPI Is Nothing Then
                SAPI = ServerAPI.GetServerAPI(PF, False, "")
            End If
            ' This is set even when SAPI already existed, so the flag always holds for this form.
            SAPI.isFromPanel = True
        Catch ex As Exception

        End Try
        Try
            ' The authorize string is URL-encoded because it is placed inside a query string. If
            ' anything fails, OpenIDLoginUrl keeps its previous value.
            OpenIDLoginUrl = PF.GetPrivateClient_OpenIDUrl & "proxyreturn=AWSSTART%23sAWSEND&r_mode=s&sid=" & PF.SID & "&auth=" & HttpUtility.UrlEncode(SAPI.makeAuthorizeString)
        Catch ex As Exception
        End Try
        Label_Version.Text = PF.ClientVersion
        Me.Text = PF.ProductUIFullName
        Try
            If File.Exists(PF.PicResxPath & "App_Title.ico") Then
                Me.Icon = PF.FileToIconResx(PF.PicResxPath & "App_Title.ico")
            End If
        Catch ex As Exception
        End Try
        ' Turning TopMost on and then off brings the form to the front once without leaving it
        ' always on top.
        Me.TopMost = True
        Me.TopMost = False
        ' True when either the stored user ID or the stored password is null. The tick uses this
        ' flag once to show the ForBRIVERIA page.
        If PF.USERID_Is_Null = True OrElse PF.userPassword_Is_Null = True Then
            IsASUSPC = True
        Else
            IsASUSPC = False
        End If
        ' Steps opened directly skip the token check. The consent, privacy and MFA steps prefill
        ' the credentials first, and MFA passes MFA_ID and UID to its page in a
        ' NameValueCollection.
        If OpenShowStepType = LoginStepType.OTP Then
            Label_ReEnter.Visible = False
            ShowLoginStep(LoginStepType.OTP, Nothing)
        ElseIf OpenShowStepType = LoginStepType.ConsentTerms Then
            TextBox_ID.Text = SAPI.NowUserID
            TextBox_Password.Text = SAPI.NowUserPassword
            ShowLoginStep(LoginStepType.ConsentTerms, Nothing)
        ElseIf OpenShowStepType = LoginStepType.PrivacyPolicy Then
            TextBox_ID.Text = SAPI.NowUserID
            TextBox_Password.Text = SAPI.NowUserPassword
            ShowLoginStep(LoginStepType.PrivacyPolicy, Nothing)
        ElseIf OpenShowStepType = LoginStepType.MFA Then
            TextBox_ID.Text = RTR.UID
            TextBox_Password.Text = SAPI.NowUserPassword
            Dim tmp As New Collections.Specialized.NameValueCollection
            tmp.Add("MFA_ID", RTR.validateid)
            tmp.Add("UID", RTR.UID)
            ' The "slientlogin" tag marks the MFA OK button for the handler that reads it.
            Button_MFA_OK.Tag = "slientlogin"
            ShowLoginStep(LoginStepType.MFA, tmp)
        Else
            ' With no preset step, the session check is deferred so it runs from the message loop
            ' after Load returns.
            LoginTimer = New Windows.Forms.Timer
            LoginTimer.Interval = 500
            LoginTimer.Start()
        End If
    End Sub

    Private Sub LoginTimer_Tick(sender As Object, e As EventArgs) Handles LoginTimer.Tick
        ' The timer is stopped before any work so a slow token request cannot cause the tick to
        ' re-enter. Only the final fallback branch restarts it.
        LoginTimer.Stop()
        LoginTimer.Enabled = False
        ' Already connected with a stored password: the form closes with OK without asking the
        ' server.
        If SAPI.IsConnected = True AndAlso PF.userPassword_Is_Null = False Then
            CloseFlag = True
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            Label_ReEnter.Visible = False
            Label_OPT_Lock.Visible = False
            LinkLabel_Unlock.Visible = False
            If IsASUSPC = True AndAlso PF.IsPrivateClient = False Then
                ShowLoginStep(LoginStepType.ForBRIVERIA, Nothing)
                ' The flag is cleared so that the next pass goes to the standard login checks
                ' instead.
                IsASUSPC = False
            Else
                If PF.USERID_Is_Null = True OrElse PF.userPassword_Is_Null = True Then
                    ShowStandardLogin()
                Else
                    SAPI.isFromPanel = True
                    ' The status decides the next step. Success closes with OK. OTP and Captcha
                    ' open their pages, while OpenID_Regist_Page and Fail fall back to the
                    ' standard login. NeedUnlock shows the lock label and unlock link and leaves
                    ' the timer stopped.
                    RTR = SAPI.API_RequestToken4()

                    If RTR.RequestToken_Status = ServerAPI_AAA.RequestTokenStatus.Success Then
                        CloseFlag = True
                        Me.DialogResult = DialogResult.OK
                        Me.Close()
                    ElseIf RTR.RequestToken_Status = ServerAPI_AAA.RequestTokenStatus.OTP Then
                        Label_ReEnter.Visible = False
                        ShowLoginStep(LoginStepType.OTP, Nothing)

                    ElseIf RTR.RequestToken_Status = ServerAPI_AAA.RequestTokenStatus.Captcha Then
                        Dim nvc_Captcha_Url As New Collections.Specialized.NameValueCollection
                        nvc_Captcha_Url.Add("CaptchaURL", RTR.Captcha_Url)
                        ShowLoginStep(LoginStepType.Captcha, nvc_Captcha_Url)

                    ElseIf RTR.RequestToken_Status = ServerAPI_AAA.RequestTokenStatus.CaptchaB Then

                        ' For CaptchaB, the page receives the captcha URL and validateid, with
                        ' validateid stored under two keys.
                        Dim nvc_Captcha_Url As New Collections.Specialized.NameValueCollection
                        nvc_Captcha_Url.Add("CaptchaURL", RTR.Captcha_Url)
                        nvc_Captcha_Url.Add("CaptchaURL_B", RTR.validateid)
                        nvc_Captcha_Url.Add("CaptchaURL_B_Had", RTR.validateid)
                        ShowLoginStep(LoginStepType.Captcha, nvc_Captcha_Url)
                    ElseIf RTR.RequestToken_Status = ServerAPI_AAA.RequestTokenStatus.OpenID_Regist_Page Then
                        ShowStandardLogin()
                    ElseIf RTR.RequestToken_Status = ServerAPI_AAA.RequestTokenStatus.UnBind_Logout Then
                        ' The message box result is ignored; after the user acknowledges it, the
                        ' form closes with OK.
                        If MsgBox(PF.GetWording("unbind_logut_message", True), MsgBoxStyle.OkOnly, Me.Text) = MsgBoxResult.Ok Then
                        End If
                        CloseFlag = True
                        Me.DialogResult = DialogResult.OK
                        Me.Close()
                    ElseIf RTR.RequestToken_Status = ServerAPI_AAA.RequestTokenStatus.NeedUnlock Then
                        Label_OPT_Lock.Visible = True
                        LinkLabel_Unlock.Visible = True
                    ElseIf RTR.RequestToken_Status = ServerAPI_AAA.RequestTokenStatus.Fail Then
                        ShowStandardLogin()
                    Else
                        ' Any other status goes back through this check on the next
                        ' tick.
                        LoginTimer.Start()
                        LoginTimer.Enabled = True

                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Private clients whose gateway URL is entered by the user get the InputSG page. Unless
    ''' Get_SG_URL_Rem is set, the URL input and the registry value are cleared first. Other private
    ''' clients get Login and all remaining clients get BeforeLogin.
    ''' </summary>
    Private Sub ShowStandardLogin()


        If PF.IsPrivateClient = True Then
            If PF.IsPrivateClient = True AndAlso PF.GetPrivateClientSG_Url_InputByUser Then
                If PF.Get_SG_URL_Rem = False Then
                    PF.PrivateClientUserInputSG_Url = ""
                    PF.RegkeyServiceGatewayURL = ""
                End If
                ShowLoginStep(LoginStepType.InputSG, Nothing)
            Else
                ShowLoginStep(LoginStepType.Login, Nothing)
            End If
        Else
            ShowLoginStep(LoginStepType.BeforeLogin, Nothing)
        End If

    End Sub
    ''' <summary>
    ''' Maps a step to the tag of its page and returns the tab page whose Tag matches that string.
    ''' Captcha and Captcha_BeforeLogin share the "Captcha" page, and any unlisted step maps to
    ''' "None". The result is Nothing when no tag matches, and the last match wins if two tags are
    ''' the same.
    ''' </summary>
    Private Function GetLoginTabIndex(ByVal StepType As LoginStepType) As TabPage
        GetLoginTabIndex = Nothing
        Dim GetTabMark As String = "None"

        If StepType = LoginStepType.ForBRIVERIA Then
            GetTabMark = "ForBRIVERIA"
        ElseIf StepType = LoginStepType.BeforeLogin Then
            GetTabMark = "BeforeLogin"
        ElseIf StepType = LoginStepType.InputSG Then
            GetTabMark = "InputSG"
        ElseIf StepType = LoginStepType.Login Then
            GetTabMark = "Login"
        ElseIf StepType = LoginStepType.Captcha Then
            GetTabMark = "Captcha"
        ElseIf StepType = LoginStepType.Captcha_BeforeLogin Then
            GetTabMark = "Captcha"
        ElseIf StepType = LoginStepType.ChcekCountryYears Then
            GetTabMark = "ChcekCountryYears"
        ElseIf StepType = LoginStepType.CreateAccount Then
            GetTabMark = "CreateAccount"
        ElseIf StepType = LoginStepType.EDM Then
            GetTabMark = "EDM"
        ElseIf StepType = LoginStepType.ForgotPassword Then
            GetTabMark = "ForgotPassword"
        ElseIf StepType = LoginStepType.None Then
            GetTabMark = "None"
        ElseIf StepType = LoginStepType.OpenIdLogin Then
            GetTabMark = "OpenIdLogin"
        ElseIf StepType = LoginStepType.OpenIdReg Then
            GetTabMark = "OpenIdReg"
        ElseIf StepType = LoginStepType.OTP Then
            GetTabMark = "OTP"
        ElseIf StepType = LoginStepType.PrivacyPolicy Then
            GetTabMark = "PrivacyPolicy"
        ElseIf StepType = LoginStepType.SAMLLogin Then
            GetTabMark = "SAMLLogin"
        ElseIf StepType = LoginStepType.ConsentTerms Then
            GetTabMark = "ConsentTerms"
        ElseIf StepType = LoginStepType.MFA Then
            GetTabMark = "MFA"
        ElseIf StepType = LoginStepType.MFA2 Then
            GetTabMark = "MFA2"
        End If

        For Each nowtp As TabPage In TabControl_Login.TabPages
            If CStr(nowtp.Tag) = GetTabMark Then
                GetLoginTabIndex = nowtp
            End If
        Next

    End Function


    ''' <summary>
    ''' All sizes are base sizes multiplied by the font rate and then rounded. For example, a rate
    ''' of 1.5 gives 975 by 723 for the form and 512 by 111 for each panel, since 511.5 rounds to
    ''' even. Returning early when the width already matches skips resizing again, and any exception
    ''' is swallowed.
    ''' </summary>
    Public Sub LoginFromSizeSet()
        Try
            If Me.Width = 650 * PF.GetOperatingSystemFontRate Then
                Exit Sub
            End If
            Me.Width = 650 * PF.GetOperatingSystemFontRate
            Me.Height = 482 * PF.GetOperatingSystemFontRate
            Panel_HadID.Width = 341 * PF.GetOperatingSystemFontRate
            Panel_HadID.Height = 74 * PF.GetOperatingSystemFontRate
            Panel_NotHave.Width = 341 * PF.GetOperatingSystemFontRate
            Panel_NotHave.Height = 74 * PF.GetOperatingSystemFontRate
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
