' Drives the mobile-app guide form through its sign-in and sign-up pages, against a
' FixedReplyServer that answers as both service portal and gateway. The constructor builds
' settings holding the texts the guide shows, points the portal at the server and primes the
' gateway and self-activation replies; each test primes the token or account replies it needs.
' Tests open the form, fill its controls and press Next by invoking the private click handler. A
' 100 ms timer closes every other open form and records its text, so assertions can check which
' messages appeared. Dispose closes the form, then the server, then restores the saved settings.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml
Imports WeldeBex
Imports Xunit

Namespace CyleZa

    ''' <summary>
    ''' The mobile-app guide as its caller opens it (PF and SAPI set, then shown), against a
    ''' FixedReplyServer standing as service portal and gateway. Message boxes are answered by a
    ''' timer that keeps their texts. The client's settings in HKCU are put back afterwards.
    ''' </summary>
    Public Class GoToMoblieWizardTests
        Implements IDisposable

        ''' <summary>
        ''' Field initialisers run before the constructor body, so these named values are saved
        ''' before the guide can write them.
        ''' </summary>
        Private ReadOnly Saved As New SavedSettings("USERID", "USERPASSWORD", "IsAgreeService")
        Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "wizardtest-" & Guid.NewGuid().ToString("N"))
        Private ReadOnly Server As New FixedReplyServer
        Private ReadOnly PF As PublicFunction
        ''' <summary>
        ''' Texts of the forms the timer closed, in order; tests compare them with the short texts
        ''' given to NewPF.
        ''' </summary>
        Private ReadOnly Messages As New List(Of String)
        ''' <summary>
        ''' Set by Open; Dispose closes it only if a test got that far.
        ''' </summary>
        Private Wizard As Global.CyleZa.GoToMoblieWizard

        Public Sub New()
            ' Pairs of text key and value: the guide's messages come out as these short texts,
            ' e.g. "login failed", which the assertions then match.
            PF = SavedSettings.NewPF(Folder, "FormLogin_Label_Loginfail", "login failed", "FormSetAccountInfo_Label_Help5", "user too short",
                "FormSetAccountInfo_Label_Help7", "password too short", "FormSetAccountInfo_emailMsg", "bad e-mail",
                "email_fields_are_not_identical_", "e-mails differ", "URL_OTP_Unlock", "https://unlock.example/?v=", "URL_Captcha_Unlock", "https://captcha.example/")
            PF.SetSettingValue("servicePortalURL", Server.Url)
            ' The server's certificate is self-made, so SSL errors are passed for its URL.
            PF.SetPassSslError(Server.Url)
            ' The gateway host is the server's own host and port, so every later call goes back to
            ' the same server.
            Dim host As String = Server.Url.Substring("https://".Length)
            Server.Reply("/member/requestservicegateway/", "<requestservicegateway><status>0</status><servicegateway>" & host & "</servicegateway></requestservicegateway>")
            Server.Reply("/member/selfactivation/", "<selfactivation><status>2</status></selfactivation>")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                ' Any exception from closing is ignored so that the server and the settings below
                ' are still restored.
                If Wizard IsNot Nothing AndAlso Not Wizard.IsDisposed Then Wizard.Close()
            Catch ex As Exception
            End Try
            Server.Dispose()
            Saved.Restore(Folder)
        End Sub

        ''' <summary>
        ''' Builds an aaa reply with the given status and token and all three relay hosts set to the
        ''' server, e.g. TokenReply("0", "TOKEN-1").
        ''' </summary>
        Private Function TokenReply(ByVal status As String, Optional ByVal token As String = "") As String
            Dim host As String = Server.Url.Substring("https://".Length)
            Return "<aaa><status>" & status & "</status><token>" & token & "</token><inforelay>" & host & "</inforelay><webrelay>" & host & "</webrelay><chameleondb>" & host & "</chameleondb></aaa>"
        End Function

        ''' <summary>Opens the guide as its caller does, with a timer that answers each message box and keeps its text.</summary>
        Private Sub Open()
            Wizard = New Global.CyleZa.GoToMoblieWizard()
            Wizard.PF = PF
            Wizard.SAPI = ServerAPI.GetServerAPI(PF, False, "")
            ' A Windows Forms timer ticks on the UI thread, so it fires while a modal message box
            ' runs its own message loop, and it closes that box.
            Dim answer As New Timer With {.Interval = 100}
            AddHandler answer.Tick, Sub()
                                        ' The list is copied first because closing a form changes
                                        ' OpenForms during the loop.
                                        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                            If f IsNot Wizard Then
                                                ' Forms with a private msgbox_text field report that
                                                ' text; any other form reports its caption.
                                                Dim t As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                                Messages.Add(If(t Is Nothing, f.Text, CStr(t.GetValue(f))))
                                                f.Close()
                                            End If
                                        Next
                                    End Sub
            answer.Start()
            ' The timer dies with the form, so it cannot close forms belonging to later tests.
            AddHandler Wizard.Disposed, Sub() answer.Dispose()
            Wizard.Show()
            ' One pass of the message loop lets the form's load and show handlers run before the
            ' test reads its step.
            Application.DoEvents()
        End Sub

        Private Function Ctl(Of T As Control)(ByVal name As String) As T
            ' Find searches nested containers; Single throws if the name matches no control or
            ' more than one.
            Return CType(Wizard.Controls.Find(name, True).Single(), T)
        End Function

        Private Sub ClickNext()
            ' Calls the private Next handler directly, so it works even when the picture box is
            ' hidden.
            GetType(Global.CyleZa.GoToMoblieWizard).GetMethod("PictureBox_Next_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Wizard, New Object() {Wizard, EventArgs.Empty})
        End Sub

        ''' <summary>From the intro to the sign-in page, with the given mode and fields.</summary>
        Private Sub ToLoginPage(ByVal register As Boolean, ByVal user As String, ByVal pwd As String, Optional ByVal mail As String = "", Optional ByVal mail2 As String = "")
            Open()
            ClickNext()
            ' The first Next leaves the intro for the sign-in page, step 1.
            Assert.Equal(1, Wizard.nowStep)
            ' The radio button chooses sign-in or sign-up; the e-mail boxes are filled only for
            ' sign-up.
            Ctl(Of RadioButton)(If(register, "RadioButton_GetNewAccount", "RadioButton_HadAccount")).Checked = True
            Ctl(Of TextBox)("TextBox_Username").Text = user
            Ctl(Of TextBox)("TextBox_Password").Text = pwd
            If register Then
                Ctl(Of TextBox)("TextBox_Email").Text = mail
                Ctl(Of TextBox)("TextBox_EmailConfirm").Text = mail2
            End If
        End Sub

        Private Function SentBodies(ByVal path As String) As List(Of XmlDocument)
            ' Each recorded request body is parsed as XML, and LoadXml throws on a body that is
            ' not XML.
            Return Server.RequestsTo(path).Select(Function(r)
                                                      Dim d As New XmlDocument
                                                      d.LoadXml(r.Body)
                                                      Return d
                                                  End Function).ToList()
        End Function

        <Fact>
        Public Sub SignIn_WithAGoodPassword_MovesToTheAppPageAndMarksTheGuideRun()
            ' Status 0 with a token is the accepted answer.
            Server.Reply("/member/requesttoken/", TokenReply("0", "TOKEN-1"))
            ToLoginPage(False, "alice@example.org", "secret1")

            ClickNext()

            Assert.Equal(2, Wizard.nowStep)
            Assert.True(Ctl(Of Panel)("Panel_Step2").Visible)
            Assert.False(Ctl(Of Panel)("Panel_Login").Visible)
            Assert.Empty(Messages)
            ' Single also proves the token was requested exactly once.
            Dim sent As XmlDocument = SentBodies("/member/requesttoken/").Single()
            Assert.Equal("alice@example.org", sent.SelectSingleNode("aaa/userid").InnerText)
            Assert.True(Wizard.SAPI.IsConnected)
            Assert.True(PF.IsAgreeService)
            ' The run mark passes whether it was stored under the user's name or under an empty
            ' name.
            Assert.True(PF.CheckFunctionWizardHadRun(RegKey_Name, AP_Name, "alice@example.org") OrElse PF.CheckFunctionWizardHadRun(RegKey_Name, AP_Name, ""))
        End Sub

        <Fact>
        Public Sub SignIn_WithAWrongPassword_StaysOnTheLoginPageWithTheFailureMessage()
            ' Status 2 is the refusal, which the guide reports with the login-failed text.
            Server.Reply("/member/requesttoken/", TokenReply("2"))
            ToLoginPage(False, "alice@example.org", "wrong12")

            ClickNext()

            Assert.Equal(1, Wizard.nowStep)
            Assert.True(Ctl(Of Panel)("Panel_Login").Visible)
            Assert.Equal(New String() {"login failed"}, Messages.ToArray())
            Assert.False(Wizard.SAPI.IsConnected)
            Assert.False(Ctl(Of TextBox)("TextBox_OTP").Visible)
        End Sub

        <Fact>
        Public Sub SignIn_NeedingASecurityCode_ShowsItsBoxAndSendsTheCodeNextTime()
            ' The first token request gets 504 and the second gets a token, so the second Next is
            ' the one the server accepts.
            Server.Reply("/member/requesttoken/", TokenReply("504"), TokenReply("0", "TOKEN-2"))
            ToLoginPage(False, "alice@example.org", "secret1")

            ClickNext()
            Assert.Equal(1, Wizard.nowStep)
            Assert.Empty(Messages)
            Assert.True(Ctl(Of TextBox)("TextBox_OTP").Visible)
            Ctl(Of TextBox)("TextBox_OTP").Text = "123456"
            ClickNext()

            Assert.Equal(2, Wizard.nowStep)
            ' Last is the second token request, which carries the typed code as auxpassword.
            Assert.Equal("123456", SentBodies("/member/requesttoken/").Last().SelectSingleNode("aaa/auxpassword").InnerText)
        End Sub

        <Theory>
        <InlineData("505", "https://unlock.example/?v=")>
        <InlineData("508", "https://captcha.example/")>
        Public Sub SignIn_LockedOrNeedingACaptcha_ShowsTheUnlockLink(ByVal status As String, ByVal url As String)
            ' 505 should show the OTP-unlock URL and 508 the captcha URL, each exactly as given to
            ' NewPF.
            Server.Reply("/member/requesttoken/", TokenReply(status))
            ToLoginPage(False, "alice@example.org", "secret1")

            ClickNext()

            Assert.Equal(1, Wizard.nowStep)
            Dim link As LinkLabel = Ctl(Of LinkLabel)("LinkLabel_LoginLock")
            Assert.True(link.Visible)
            Assert.Equal(url, CStr(link.Links(0).LinkData))
            Assert.False(Ctl(Of TextBox)("TextBox_OTP").Visible)
        End Sub

        <Fact>
        Public Sub Register_WithEveryFieldWrong_ListsEachRuleAndSendsNothing()
            ' Each field breaks one rule: user "ab" and password "12345" are too short, "a@b"
            ' fails the e-mail check and the confirmation differs.
            ToLoginPage(True, "ab", "12345", "a@b", "x@b.org")
            Ctl(Of CheckBox)("CheckBox_TermsOfUse").Checked = True

            ClickNext()

            Assert.Equal(1, Wizard.nowStep)
            ' All four messages come in one box, joined by CRLF in this order.
            Assert.Equal(New String() {"user too short" & vbCrLf & "password too short" & vbCrLf & "bad e-mail" & vbCrLf & "e-mails differ"}, Messages.ToArray())
            ' No account creation was requested, because validation stopped it.
            Assert.Empty(Server.RequestsTo("/member/createnewfreeaccount/"))
        End Sub

        <Fact>
        Public Sub Register_WithGoodFields_OpensTheAccountStoresItAndSignsIn()
            Server.Reply("/member/createnewfreeaccount/", "<createnewfreeaccount><status>0</status></createnewfreeaccount>")
            Server.Reply("/member/requesttoken/", TokenReply("0", "TOKEN-3"))
            ToLoginPage(True, "carol@example.org", "secret99", "carol@example.org", "carol@example.org")
            Ctl(Of CheckBox)("CheckBox_TermsOfUse").Checked = True
            ' Waits up to 20 seconds (200 × 100 ms) for IsAutoAccount to leave -1 before pressing
            ' Next.
            Dim waited As Integer = 0
            Do While Wizard.IsAutoAccount = -1 AndAlso waited < 200
                Threading.Thread.Sleep(100)
                waited += 1
            Loop

            ClickNext()

            Assert.Equal(2, Wizard.nowStep)
            Dim sent As XmlDocument = SentBodies("/member/createnewfreeaccount/").Single()
            Assert.Equal("carol@example.org", sent.SelectSingleNode("createnewfreeaccount/userid").InnerText)
            Assert.Equal("carol@example.org", sent.SelectSingleNode("createnewfreeaccount/email").InnerText)
            ' The new user ID ends up stored in the settings.
            Assert.Equal("carol@example.org", PF.GetUID)
            Assert.True(Wizard.SAPI.IsConnected)
        End Sub

        <Theory>
        <InlineData("erin@example.org", True)>
        <InlineData("@@auto0001", False)>
        Public Sub LoginCheckTimer_MovesToTheAppPageOnceARealAccountIsStored(ByVal user As String, ByVal moves As Boolean)
            ' Empty fields: any move must come from the form's timer, not from Next.
            ToLoginPage(False, "", "")
            Dim c As New CRijndael()
            ' Stored values take the "Encrypt:" form: the text is encrypted twice, with the outer
            ' layer keyed by PF.GetPC_ID().
            PF.USERID = "Encrypt:" & c.StringEncrypt(c.StringEncrypt(user, ""), PF.GetPC_ID())
            PF.userPassword = "Encrypt:" & c.StringEncrypt(c.StringEncrypt("secret1", ""), PF.GetPC_ID())

            ' Three timer intervals, pumping messages all the while so the form's timer can tick.
            Dim until As Date = Now.AddMilliseconds(PF.LoginCheckTimerInterval * 3)
            Do While Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop

            Assert.Equal(moves, Ctl(Of Panel)("Panel_Step2").Visible)
            Assert.Equal(Not moves, Ctl(Of Panel)("Panel_Login").Visible)
            ' An auto-account name like "@@auto0001" is not taken as a real account, so neither
            ' the page nor the run mark changes.
            Assert.Equal(moves, PF.CheckFunctionWizardHadRun(RegKey_Name, AP_Name, ""))
        End Sub

        <Fact>
        Public Sub Open_WhenTheGuideHasRunForTheStoredUser_StartsOnTheAppPage()
            PF.USERID = "dave@example.org"
            PF.userPassword = "secret1"
            ' Marking the guide as run before Open makes it start on step 2 with Next hidden.
            PF.SetFunctionWizardHadRun(RegKey_Name, AP_Name, "")

            Open()

            Assert.Equal(2, Wizard.nowStep)
            Assert.True(Ctl(Of Panel)("Panel_Step2").Visible)
            Assert.False(Ctl(Of PictureBox)("PictureBox_Next").Visible)
        End Sub
    End Class
End Namespace
