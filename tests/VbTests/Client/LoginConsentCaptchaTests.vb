' Checks a sign-in that first stops at the consent-terms step and then, when it is repeated, is
' asked for an image code. The code typed there must go out with the next token request, and the
' window must close with OK.
Imports System.Windows.Forms
Imports Xunit

Namespace Client

    Partial Public Class LoginFormTests

        ''' <summary>The sign-in made again by "I agree" asks for an image code: the shared Next sends it.</summary>
        <Fact>
        Public Sub ConsentTerms_ThenImageCode_NextSignsInWithTheCode()
            ' Replies are queued in order: status 284 first, which leads to consent, then the
            ' gateway address.
            Server.Reply("/member/requestservicegateway/", "<requestservicegateway><status>284</status></requestservicegateway>",
                         "<requestservicegateway><status>0</status><servicegateway>" & Host & "</servicegateway></requestservicegateway>")
            ' The first token request gets status 508 with a captcha address on the local server;
            ' the next succeeds.
            Server.Reply("/member/requesttoken/", "<aaa><status>508</status><auxpasswordurl>" & Server.Url & "/captcha/</auxpasswordurl></aaa>", TokenReply("0"))
            ToLogin()
            SignIn("alice@example.com", "secret99")
            WaitFor(Function() StepShown = "ConsentTerms")
            ClickNext()
            WaitFor(Function() StepShown = "Login" AndAlso Ctl(Of TextBox)("TextBox_LoginCaptcha").Visible)
            Ctl(Of TextBox)("TextBox_LoginCaptcha").Text = "x7k2"
            ClickNext()
            WaitFor(Function() ClosedWith = DialogResult.OK)
            ' The last token request carries the typed code in its auxpassword element.
            Assert.Equal("x7k2", Sent("/member/requesttoken/").Last().SelectSingleNode("//auxpassword").InnerText)
        End Sub

    End Class

End Namespace
