' Opens the client's sign-in window the way the tray does and steps it with its shared Next
' button. A local server answers each request path with queued replies and records what was sent.
' A timer closes every other window that appears and keeps its text in Messages. WaitFor pumps
' messages until a step, a message or the close result shows up, then asserts it with a
' diagnostic. Each test builds its own settings in a temporary folder, and Dispose restores the
' saved registry values.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml
Imports WeldeBex
Imports Xunit

Namespace Client

    ''' <summary>
    ''' The client's sign-in window as the tray opens it (the globals PF and SAPI set, then shown),
    ''' driven through its shared Next/Back buttons, against a FixedReplyServer standing as service
    ''' portal and gateway. Message boxes are answered by a timer that keeps their texts. The
    ''' client's settings in HKCU are put back afterwards.
    ''' </summary>
    Public Class LoginFormTests
        Implements IDisposable

        ''' <summary>
        ''' These value names are snapshotted now and written back by Restore.
        ''' </summary>
        Private ReadOnly Saved As New SavedSettings("USERID", "USERPASSWORD", "UserInputSG", "SGURLRem", "serviceGatewayURL")
        Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "logintest-" & Guid.NewGuid().ToString("N"))
        Private ReadOnly Server As New FixedReplyServer
        Private ReadOnly PF As PublicFunction
        ''' <summary>
        ''' Texts of the message boxes the answer timer closed, in the order they were closed.
        ''' </summary>
        Private ReadOnly Messages As New List(Of String)
        Private Form As Global.EvbeRen.LoginForm
        ''' <summary>How the window closed, kept when it closes (None while it is open).</summary>
        Private ClosedWith As DialogResult = DialogResult.None

        Public Sub New()
            ' NewPF pairs message keys with texts. The tests wait for these two texts to tell
            ' which failure was reported.
            PF = SavedSettings.NewPF(Folder, "FormLogin_msg_Loginfail_IDandPW", "bad id or password", "otp.authfail", "wrong ticket")
            PF.SetSettingValue("servicePortalURL", Server.Url)
            ' Lets requests to the local server's URL go through despite its SSL certificate.
            PF.SetPassSslError(Server.Url)
            ' Default replies for the gateway lookup, account info and privilege check, which any
            ' sign-in makes.
            Server.Reply("/member/requestservicegateway/", "<requestservicegateway><status>0</status><servicegateway>" & Host & "</servicegateway></requestservicegateway>")
            Server.Reply("/member/getinfo/", "<getinfo><status>0</status><usedcapacity>0</usedcapacity><freecapacity>10</freecapacity><isemailconfirmed>1</isemailconfirmed></getinfo>")
            Server.Reply("/member/ishasprivilegeenabled/", "<ishasprivilegeenabled><status>0</status><enable>0</enable></ishasprivilegeenabled>")
            Global.EvbeRen.PublicModule.PF = PF
            Global.EvbeRen.PublicModule.SAPI = ServerAPI.GetServerAPI(PF, False, "")
            ' The account's mail is confirmed (the sign-in waits for that through getinfo).
            Global.EvbeRen.PublicModule.SAPI.Package_isemailconfirmed = 1
        End Sub

        Private ReadOnly Property Host As String
            Get
                Return Server.Url.Substring("https://".Length)
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                ' Errors while disposing are ignored so that Server.Dispose and Restore still run.
                If Form IsNot Nothing AndAlso Not Form.IsDisposed Then Form.Dispose()
            Catch ex As Exception
            End Try
            ' The server is stopped before the settings are restored.
            Server.Dispose()
            Saved.Restore(Folder)
        End Sub

        Private Function TokenReply(ByVal status As String, Optional ByVal extra As String = "") As String
            ' status decides the outcome; every relay and database address points back at the
            ' local server. extra is inserted just before the closing tag.
            Return "<aaa><status>" & status & "</status><token>tk1</token><inforelay>" & Host & "</inforelay><webrelay>" & Host & "</webrelay><chameleondb>" & Host &
                "</chameleondb><package><id>1</id><display>FREE</display><capacity>5120</capacity><expire>2099/12/31</expire><packageattrs>00f01</packageattrs></package>" &
                "<isemailconfirmed>1</isemailconfirmed>" & extra & "</aaa>"
        End Function

        ''' <summary>Opens the window as the tray does, with a timer that answers each message box and keeps its text.</summary>
        Private Sub Open(Optional ByVal stepType As Global.EvbeRen.LoginForm.LoginStepType = Global.EvbeRen.LoginForm.LoginStepType.None, Optional ByVal rtr As RequestToken_Return = Nothing)
            Form = New Global.EvbeRen.LoginForm()
            Form.OpenShowStepType = stepType
            Form.SET_RTR(rtr)
            Dim answer As New Timer With {.Interval = 100}
            AddHandler answer.Tick, Sub()
                                        ' ToList copies the open forms first, because closing one
                                        ' changes OpenForms during the loop.
                                        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                            ' Any window other than the sign-in window is treated
                                            ' as a message box.
                                            If f IsNot Form Then
                                                ' Uses the private msgbox_text field when the box's
                                                ' type has one, otherwise the window caption.
                                                Dim t As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                                Messages.Add(If(t Is Nothing, f.Text, CStr(t.GetValue(f))))
                                                f.Close()
                                            End If
                                        Next
                                    End Sub
            answer.Start()
            ' The answer timer lives as long as the sign-in window.
            AddHandler Form.Disposed, Sub() answer.Dispose()
            ' The result is read in FormClosed, because StepShown only reports "(closed)" once the
            ' form is disposed.
            AddHandler Form.FormClosed, Sub() ClosedWith = Form.DialogResult
            Form.Show()
            Application.DoEvents()
        End Sub

        Private Function Ctl(Of T As Control)(ByVal name As String) As T
            ' Searches nested controls. Single throws unless exactly one control has the name, so
            ' a misspelt name fails at once.
            Return CType(Form.Controls.Find(name, True).Single(), T)
        End Function

        Private ReadOnly Property StepShown As String
            Get
                If Form.IsDisposed Then Return "(closed)"
                ' The selected tab page's Tag names the step.
                Return CStr(Ctl(Of TabControl)("TabControl_Login").SelectedTab.Tag)
            End Get
        End Property

        ''' <summary>Pumps the window's messages until the condition holds (at most 15 s).</summary>
        Private Sub WaitFor(ByVal cond As Func(Of Boolean))
            Dim until As Date = Now.AddSeconds(15)
            ' The condition is tested before any pumping, so one that already holds returns at
            ' once.
            Do Until cond() OrElse Now > until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            ' Re-checks the condition so a time-out fails. The message gives the step, the box
            ' texts and the paths sent.
            Assert.True(cond(), "step " & StepShown & "; messages: " & String.Join(" | ", Messages) & "; sent: " & String.Join(" ", Server.Requests.Select(Function(r) r.Path)))
        End Sub

        Private Sub ClickNext()
            ' Next is shared by all steps; its Tag tells which action a click runs.
            Ctl(Of Button)("Button_Op_Next").PerformClick()
            Application.DoEvents()
        End Sub

        ''' <summary>From the first page of a new PC (no stored account) to the Login step.</summary>
        Private Sub ToLogin()
            FromFirstPage("RadioButton_HadID", "Login")
        End Sub

        ''' <summary>From the first page of a new PC, the choice of the BeforeLogin step, up to the step it leads to.</summary>
        Private Sub FromFirstPage(ByVal choice As String, ByVal stepName As String)
            Open()
            ' Next's Tag becoming "Button_StartAWS" marks the first page as ready.
            WaitFor(Function() CStr(Ctl(Of Button)("Button_Op_Next").Tag) = "Button_StartAWS")
            ClickNext()
            WaitFor(Function() StepShown = "BeforeLogin")
            ' The radio button chosen on BeforeLogin decides which step Next leads to.
            Ctl(Of RadioButton)(choice).Checked = True
            ClickNext()
            WaitFor(Function() StepShown = stepName)
        End Sub

        Private Sub SignIn(ByVal id As String, ByVal pwd As String)
            Ctl(Of TextBox)("TextBox_ID").Text = id
            Ctl(Of TextBox)("TextBox_Password").Text = pwd
            ClickNext()
        End Sub

        ''' <summary>
        ''' Parses each request body sent to the path as XML, oldest first, so Last is the most
        ''' recent.
        ''' </summary>
        Private Function Sent(ByVal path As String) As List(Of XmlDocument)
            Return Server.RequestsTo(path).Select(Function(r)
                                                      Dim d As New XmlDocument
                                                      d.LoadXml(r.Body)
                                                      Return d
                                                  End Function).ToList()
        End Function

        <Fact>
        Public Sub PasswordSignIn_GoodPassword_ClosesOkAndKeepsTheAccount()
            Server.Reply("/member/requesttoken/", TokenReply("0"))
            ToLogin()
            SignIn("alice@example.com", "secret99")
            WaitFor(Function() ClosedWith = DialogResult.OK)
            ' The user id sent is the plain one, while the stored USERID carries the "Encrypt2:"
            ' prefix.
            Assert.Equal("alice@example.com", Sent("/member/requesttoken/").Last().SelectSingleNode("//userid").InnerText)
            Assert.StartsWith("Encrypt2:", PF.USERID)
            Assert.False(PF.userPassword_Is_Null)
        End Sub

        <Fact>
        Public Sub PasswordSignIn_WrongPasswordOrNoId_ShowsTheMessageAndStays()
            ' Status 2 is the reply for a wrong password.
            Server.Reply("/member/requesttoken/", TokenReply("2"))
            ToLogin()
            SignIn("", "secret99")
            WaitFor(Function() Messages.Contains("bad id or password"))
            ' An empty id is rejected with the message before any token request goes out.
            Assert.Empty(Server.RequestsTo("/member/requesttoken/"))
            ' Cleared so that the next wait needs a new message.
            Messages.Clear()
            SignIn("alice@example.com", "wrong")
            WaitFor(Function() Messages.Contains("bad id or password"))
            Assert.NotEmpty(Server.RequestsTo("/member/requesttoken/"))
            Assert.Equal("Login", StepShown)
            Assert.Equal(DialogResult.None, ClosedWith)
        End Sub

        <Fact>
        Public Sub PasswordSignIn_EnterInThePasswordBox_SignsIn()
            Server.Reply("/member/requesttoken/", TokenReply("0"))
            ToLogin()
            Ctl(Of TextBox)("TextBox_ID").Text = "alice@example.com"
            Ctl(Of TextBox)("TextBox_Password").Text = "secret99"
            ' ChrW(13) is Enter, given straight to the private KeyPress handler of the password
            ' box.
            GetType(Global.EvbeRen.LoginForm).GetMethod("TextBox_Password_KeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, New Object() {Form, New KeyPressEventArgs(ChrW(13))})
            WaitFor(Function() ClosedWith = DialogResult.OK)
        End Sub

        <Fact>
        Public Sub ConsentTerms_Status284_AgreeingSignsInAgain()
            ' Status 284 on the first gateway request leads to the consent step; the second
            ' request gets the gateway address.
            Server.Reply("/member/requestservicegateway/", "<requestservicegateway><status>284</status></requestservicegateway>",
                         "<requestservicegateway><status>0</status><servicegateway>" & Host & "</servicegateway></requestservicegateway>")
            Server.Reply("/member/requesttoken/", TokenReply("0"))
            ToLogin()
            SignIn("alice@example.com", "secret99")
            WaitFor(Function() StepShown = "ConsentTerms")
            ClickNext()
            WaitFor(Function() ClosedWith = DialogResult.OK)
            ' Two gateway requests show that agreeing started the sign-in again.
            Assert.Equal(2, Server.RequestsTo("/member/requestservicegateway/").Count)
        End Sub

        <Fact>
        Public Sub Otp_WrongCodeShowsItsMessage_RightCodeSignsIn()
            ' Three token replies in order: 504 for the password sign-in, which leads to OTP; 504
            ' again for the wrong code; then success.
            Server.Reply("/member/requesttoken/", "<aaa><status>504</status></aaa>", "<aaa><status>504</status></aaa>", TokenReply("0"))
            ToLogin()
            SignIn("alice@example.com", "secret99")
            WaitFor(Function() StepShown = "OTP")
            ' The re-enter label is hidden until a code has been rejected.
            Assert.False(Ctl(Of Label)("Label_ReEnter").Visible)
            Ctl(Of TextBox)("TextBox_OTP").Text = "000000"
            ClickNext()
            WaitFor(Function() Ctl(Of Label)("Label_ReEnter").Visible)
            Assert.Equal("OTP", StepShown)
            Ctl(Of TextBox)("TextBox_OTP").Text = "123456"
            ClickNext()
            WaitFor(Function() ClosedWith = DialogResult.OK)
            ' The accepted code goes out in the auxpassword element of the last token request.
            Assert.Equal("123456", Sent("/member/requesttoken/").Last().SelectSingleNode("//auxpassword").InnerText)
        End Sub

        <Fact>
        Public Sub Mfa_OpenedByTheTray_TicketThenVerifyThenSignedIn()
            ' The reply the tray would keep from a sign-in that asked for MFA.
            Dim rtr As New RequestToken_Return With {.UID = "alice@example.com", .validateid = "m1", .RequestToken_Status = RequestTokenStatus.AAA_MFA_check}
            ' The expiry is ten minutes from now, in Unix milliseconds, so the ticket has not
            ' expired.
            Server.Reply("/mfa/ticket/", "{""status"":""0"",""UID"":""alice@example.com"",""target"":""a****@example.com"",""midwayToken"":""mid9"",""expiryDttmMillis"":" & DateTimeOffset.UtcNow.AddMinutes(10).ToUnixTimeMilliseconds() & ",""reInitHintSeconds"":60}")
            ' The first verify is rejected with status 2 and the second accepted.
            Server.Reply("/mfa/verify/", "{""status"":""2""}", "{""status"":""0""}")
            Server.Reply("/member/requesttoken/", TokenReply("0"))
            ' The window opens directly at MFA without passing the Login step, so the gateway
            ' address and password are set here.
            Global.EvbeRen.PublicModule.SAPI.ServiceGatewayURL = Server.Url
            Global.EvbeRen.PublicModule.SAPI.NowUserPassword = "secret99"
            Open(Global.EvbeRen.LoginForm.LoginStepType.MFA, rtr)
            WaitFor(Function() StepShown = "MFA")
            ClickNext()
            WaitFor(Function() StepShown = "MFA2")
            Ctl(Of TextBox)("TextBox_MFA2_onetimeTicket").Text = "000000"
            ClickNext()
            WaitFor(Function() Messages.Contains("wrong ticket"))
            Ctl(Of TextBox)("TextBox_MFA2_onetimeTicket").Text = "654321"
            ClickNext()
            WaitFor(Function() ClosedWith = DialogResult.OK)
            ' The final verify request carries both the midway token from the ticket reply and the
            ' typed ticket.
            Assert.Contains("mid9", Server.RequestsTo("/mfa/verify/").Last().Body)
            Assert.Contains("654321", Server.RequestsTo("/mfa/verify/").Last().Body)
        End Sub

        ''' <summary>Each failed token request lands on the step or message its status calls for.</summary>
        <Fact>
        Public Sub LoginFailHandle_RoutesEachStatusToItsStep()
            ToLogin()
            ' Calls the private failure handler with a given reply, then pumps once so the step
            ' change is shown.
            Dim route = Sub(r As RequestToken_Return)
                            GetType(Global.EvbeRen.LoginForm).GetMethod("LoginFailHandle", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, New Object() {r})
                            Application.DoEvents()
                        End Sub
            route(New RequestToken_Return With {.RequestToken_Status = RequestTokenStatus.Need_OTP})
            Assert.Equal("OTP", StepShown)
            route(New RequestToken_Return With {.RequestToken_Status = RequestTokenStatus.RequestToken_OTPLock})
            Assert.True(Ctl(Of LinkLabel)("LinkLabel_Unlock").Visible)
            route(New RequestToken_Return With {.RequestToken_Status = RequestTokenStatus.Need_Captcha_Before, .Captcha_Url = Server.Url & "/captcha/", .validateid = "v1"})
            Assert.Equal("Login", StepShown)
            Assert.True(Ctl(Of TextBox)("TextBox_LoginCaptcha").Visible)
            ' The captcha's validateid is kept in the PictureBox's Tag under the key CaptchaURL_B.
            Assert.Equal("v1", CType(Ctl(Of PictureBox)("PictureBox_LoginCaptcha").Tag, Specialized.NameValueCollection)("CaptchaURL_B"))
            route(New RequestToken_Return With {.RequestToken_Status = RequestTokenStatus.AAA_MFA_check, .validateid = "m1", .UID = "alice"})
            Assert.Equal("MFA", StepShown)
            route(New RequestToken_Return With {.RequestToken_Status = RequestTokenStatus.ConsentTermsNotUpdated})
            Assert.Equal("ConsentTerms", StepShown)
            ' Next's Tag switches to the consent action.
            Assert.Equal("Button_ConsentTerms_NEXT", CStr(Ctl(Of Button)("Button_Op_Next").Tag))
            ' A general failure with status 285 keeps the consent step.
            route(New RequestToken_Return With {.RequestToken_Status = RequestTokenStatus.RequestToken_Fail, .status = "285"})
            Assert.Equal("ConsentTerms", StepShown)
            route(New RequestToken_Return With {.RequestToken_Status = RequestTokenStatus.RequestToken_LoginFail, .status = "2"})
            ' A login failure with status 2 is reported by message box, so it is waited for rather
            ' than checked at once.
            WaitFor(Function() Messages.Contains("bad id or password"))
        End Sub

        ''' <summary>While the sign-in waits for the account info to tell whether the mail is confirmed, closing the window ends the wait.</summary>
        <Fact>
        Public Sub PasswordSignIn_WaitingForTheAccountInfo_TheWindowCanBeClosed()
            ' Without the mail-confirmed flag in the reply or in getinfo, the sign-in keeps
            ' waiting for it.
            Server.Reply("/member/requesttoken/", TokenReply("0").Replace("<isemailconfirmed>1</isemailconfirmed>", ""))
            Server.Reply("/member/getinfo/", "<getinfo><status>0</status><usedcapacity>0</usedcapacity><freecapacity>10</freecapacity></getinfo>")
            Global.EvbeRen.PublicModule.SAPI.Package_isemailconfirmed = 0
            ToLogin()
            ' Closes the window 1.5 s after start, while the sign-in is still waiting.
            Dim closer As New Timer With {.Interval = 1500}
            AddHandler closer.Tick, Sub()
                                        closer.Stop()
                                        If Not Form.IsDisposed Then Form.Close()
                                    End Sub
            closer.Start()
            ' Answered after a while in any case, so the wait ends also where the window cannot close.
            Dim later As New Threading.Thread(Sub()
                                                  Threading.Thread.Sleep(5000)
                                                  Global.EvbeRen.PublicModule.SAPI.Package_isemailconfirmed = 1
                                              End Sub) With {.IsBackground = True}
            later.Start()
            SignIn("alice@example.com", "secret99")
            WaitFor(Function() ClosedWith <> DialogResult.None)
            ' Closing during the wait ends the window with Cancel, not OK.
            Assert.Equal(DialogResult.Cancel, ClosedWith)
        End Sub
    End Class

End Namespace
