Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

Namespace Client

    ''' <summary>
    ''' The Google / Facebook sign-in of the login window: the FixedReplyServer stands as Keycloak,
    ''' service portal, gateway and the close page the browser is sent back to (the code's fixed
    ''' address of that page is pointed at it, as the proxy setting does for a run by hand).
    ''' </summary>
    Partial Public Class LoginFormTests

        Private Function FormField(ByVal name As String) As FieldInfo
            Return GetType(Global.EvbeRen.LoginForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
        End Function

        ''' <summary>Clicks the provider's button and answers the wait's check for its state with code (the browser's part).</summary>
        Private Sub OpenIdClick(ByVal button As String, ByVal code As String)
            PF.SetSettingValue("keycloakURL", Server.Url)
            FormField("Url_redirect_omniutilsa").SetValue(Form, Server.Url & "/omniutils/close.html?provider=google&url=")
            Server.Reply("/auth/realms/omnistor/protocol/openid-connect/token", "{""access_token"":""at1""}")
            Server.Reply("/auth/realms/omnistor/protocol/openid-connect/userinfo", "{""email"":""carol@example.com""}")
            Server.Reply("/member/getrefreshticket/", "<getrefreshticket><status>0</status><refreshticket>rt2</refreshticket></getrefreshticket>")
            Server.Reply("/member/requesttoken/", TokenReply("0"))
            Ctl(Of Button)(button).Visible = True
            Ctl(Of Button)(button).PerformClick()
            Server.Reply("/omniutils/close.html?state=" & CStr(FormField("OPENID_CheckServer_State").GetValue(Form)), code)
            Assert.True(Ctl(Of Panel)("Panel_Wait_OpenID_Login").Visible)
        End Sub

        <Fact>
        Public Sub GoogleSignIn_KnownAccount_SignsInWithTheRefreshTicketOfTheKeycloakToken()
            Server.Reply("/member/restmemberlogin/", "<restmemberlogin><status>0</status><userid>carol@example.com</userid><refreshticket>rt1</refreshticket></restmemberlogin>")
            ToLogin()
            OpenIdClick("Button_Login_Google", "code1")
            WaitFor(Function() ClosedWith = DialogResult.OK)
            Assert.Contains("code=code1", Server.RequestsTo("/auth/realms/omnistor/protocol/openid-connect/token").Single().Body)
            Assert.Equal("at1", Sent("/member/restmemberlogin/").Single().SelectSingleNode("//accessToken").InnerText)
            Assert.Equal("rt1", Sent("/member/requesttoken/").Single().SelectSingleNode("//refreshticket").InnerText)
            ' The next start signs in with the ticket the gateway gave afterwards.
            Assert.Equal("rt2", PF.ObsazaAES_StringDecrypt(PF.ObsazaAES_StringDecrypt(PF.OpenID2_RequestReflashToekn.Replace("Encrypt2:", ""), PF.GetPC_ID2), ""))
        End Sub

        <Fact>
        Public Sub FacebookRegistration_NewAccount_OpenIdRegStepThenNextRegistersAndSignsIn()
            Server.Reply("/member/restmemberlogin/", "<restmemberlogin><status>0</status><userid>carol@example.com</userid><refreshticket>rt1</refreshticket></restmemberlogin>")
            FromFirstPage("RadioButton_NotHave", "ChcekCountryYears")
            ' The designer hides the Facebook buttons.
            OpenIdClick("Button_Reg_FB", "code2")
            WaitFor(Function() StepShown = "OpenIdReg")
            Assert.Equal("carol@example.com", Ctl(Of TextBox)("UTextBox_OpenIdReg_Userid").Text)
            ClickNext()
            WaitFor(Function() Messages.Count > 0)
            Assert.Empty(Server.RequestsTo("/member/restmemberlogin/"))
            Ctl(Of CheckBox)("CheckBox_OpenIdReg_EULA").Checked = True
            ClickNext()
            WaitFor(Function() ClosedWith = DialogResult.OK)
            Assert.Equal("1", Sent("/member/restmemberlogin/").Single().SelectSingleNode("//register").InnerText)
            Assert.Equal("carol@example.com", Sent("/member/restmemberlogin/").Single().SelectSingleNode("//userid").InnerText)
        End Sub

        ''' <summary>Cancel, and the end of the wait after its time-out text, go back to the step the sign-in came from.</summary>
        <Fact>
        Public Sub OpenIdWait_CancelAndTimeOut_ReturnToTheStep()
            ToLogin()
            OpenIdClick("Button_Login_Google", "")
            Ctl(Of Button)("Button_Wait_OpenID_Login_Cancel").PerformClick()
            Assert.False(Ctl(Of Panel)("Panel_Wait_OpenID_Login").Visible)
            Assert.Equal("Login", StepShown)
            OpenIdClick("Button_Login_Google", "")
            CType(FormField("OPENID_CheckServer_Q").GetValue(Form), Queue(Of Integer)).Clear()
            WaitFor(Function() Ctl(Of Label)("Label_Wait_OpenID_Login").Visible)
            WaitFor(Function() Not Ctl(Of Panel)("Panel_Wait_OpenID_Login").Visible)
            Assert.Equal("Login", StepShown)
            Assert.Equal(DialogResult.None, ClosedWith)
        End Sub

    End Class

End Namespace
