/*
 * Drives the panel's login, one-time-code, edition, proxy and logout paths the way the movie
 * would. A fake service function on one FixedServer answers both the portal and the gateway. Each
 * test resets the registry and the panel's statics with Prepare, runs the form on the shared STA
 * thread, and waits for movie calls or closed dialogs. Once the body returns, it checks the
 * registry values the panel stored, decrypting those the panel stores encrypted.
 */
extern alias elberix;

using System;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace CsTests.Panel
{
    /// <summary>The panel reads and writes the shared YoStore keys, so its tests run alone.</summary>
    [CollectionDefinition("Panel registry", DisableParallelization = true)]
    public class PanelRegistryCollection
    {
    }

    /// <summary>
    /// The panel's jobs as the movie drives them, against a local listener playing the service
    /// portal and gateway (the account alice / secret, an OTP account bob with code 123456).
    /// </summary>
    [Collection("Panel registry")]
    public class PanelLoginTests
    {
        /// <summary>
        /// Returns the text between the first &lt;name&gt; and the first &lt;/name&gt;, or "" if
        /// either is missing. For example, with
        /// "&lt;a&gt;&lt;userid&gt;x&lt;/userid&gt;&lt;/a&gt;", start is 3 and end is 12, so
        /// Substring(11, 12-3-8) gives "x". Tags with attributes are not matched.
        /// </summary>
        private static string Tag(string xml, string name)
        {
            int start = xml.IndexOf("<" + name + ">");
            int end = xml.IndexOf("</" + name + ">");
            return start < 0 || end < 0 ? "" : xml.Substring(start + name.Length + 2, end - start - name.Length - 2);
        }

        /// <summary>
        /// BitConverter gives upper-case hex pairs joined by dashes. Removing the dashes gives 32
        /// upper-case hex digits.
        /// </summary>
        private static string Md5Hex(string text)
        {
            using (System.Security.Cryptography.MD5 md5 = System.Security.Cryptography.MD5.Create())
            {
                return BitConverter.ToString(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text))).Replace("-", "");
            }
        }

        /// <summary>
        /// The one-element array lets the reply function use the server's own Host, which is filled
        /// in only after the server is constructed. Replies are chosen by request path.
        /// </summary>
        private static Func<string, string, string> Service(FixedServer[] self, string package = "WebStorage_Free")
        {
            return (path, xml) =>
            {
                string uid = Tag(xml, "userid");
                // The password passes only if it arrives as the upper-case MD5 hex of "secret".
                bool passwordOk = Tag(xml, "password") == Md5Hex("secret");
                switch (path)
                {
                    case "/member/requestservicegateway/":
                        // A good password gets status 0 and a gateway pointing back at this same
                        // server. A bad one gets status 2 and no gateway.
                        return passwordOk
                            ? "<requestservicegateway><status>0</status><servicegateway>" + self[0].Host + "</servicegateway></requestservicegateway>"
                            : "<requestservicegateway><status>2</status></requestservicegateway>";
                    case "/member/requesttoken/":
                        // The one-time-code account without the right auxpassword gets status 504
                        // and no token.
                        if (uid == "bob" && Tag(xml, "auxpassword") != "123456")
                        {
                            return "<aaa><status>504</status></aaa>";
                        }
                        // The token is "TK-" plus the user id. The package id comes from the test,
                        // and every relay and search host points back at this server.
                        return "<aaa><status>0</status><token>TK-" + uid + "</token><package><id>" + package + "</id><display>plan</display></package>"
                            + "<inforelay>" + self[0].Host + "</inforelay><webrelay>" + self[0].Host + "</webrelay><searchserver>" + self[0].Host + "</searchserver></aaa>";
                    case "/member/getinfo/":
                        // Account info is returned only when the token matches the one
                        // requesttoken issued for that user id.
                        return Tag(xml, "token") == "TK-" + Tag(xml, "userid")
                            ? "<getinfo><status>0</status><account>" + Tag(xml, "userid") + "</account><capacity>5120</capacity><usedcapacity>1024</usedcapacity><freecapacity>4096</freecapacity><expire>2027/12/31</expire></getinfo>"
                            : "<getinfo><status>2</status></getinfo>";
                    case "/member/getuserstate/":
                        return "<getuserstate><status>0</status><servicestate><serviceid>1</serviceid><userstate>4</userstate></servicestate></getuserstate>";
                }
                // Paths not handled above get status 999.
                return "<error><status>999</status></error>";
            };
        }

        private static FixedServer StartService(string package = "WebStorage_Free")
        {
            FixedServer[] self = new FixedServer[1];
            self[0] = new FixedServer(Service(self, package));
            return self[0];
        }

        [Fact]
        public void GoodAccountSignsInAndTheAccountInfoReachesTheMovie()
        {
            using (FixedServer server = StartService())
            {
                PanelUnderTest.Prepare(server);
                PanelUnderTest.OnSta(() =>
                {
                    using (PanelUnderTest panel = new PanelUnderTest())
                    {
                        // The movie's ready call should make the panel show the login screen.
                        panel.Movie("isReady");
                        Assert.Contains("showLogin", panel.MovieCalls);

                        panel.Movie("callLogin", "alice", "secret");

                        // On failure, the message lists the server's recorded requests and the
                        // movie calls.
                        Assert.True(panel.WaitFor(() => panel.MovieCalls.Contains("updatePanelExpire")), string.Join("\n", server.Requests) + panel.MovieCalls);
                        // The account info reaches the movie as an HTML-encoded XML string
                        // argument.
                        Assert.Contains("&lt;account&gt;alice&lt;/account&gt;&lt;capacity&gt;5120&lt;/capacity&gt;&lt;usedcapacity&gt;1024&lt;/usedcapacity&gt;&lt;freecapacity&gt;4096&lt;/freecapacity&gt;&lt;expire&gt;2027/12/31&lt;/expire&gt;", panel.MovieCalls);
                        // The first argument must be 4. The only 4 the fake service sends is the
                        // getuserstate userstate.
                        Assert.Contains("<invoke name=\"updatePanelExpire\" returntype=\"xml\"><arguments><string>4</string>", panel.MovieCalls);
                    }
                });
                // The stored credentials and token are encrypted, so they are read back through
                // the same StringDecrypt.
                Assert.Equal("alice", elberix::Obsaza.Utility.SimpleEncrypt.StringDecrypt(PanelUnderTest.Get("USERID")));
                Assert.Equal("secret", elberix::Obsaza.Utility.SimpleEncrypt.StringDecrypt(PanelUnderTest.Get("USERPASSWORD")));
                Assert.Equal("TK-alice", elberix::Obsaza.Utility.SimpleEncrypt.StringDecrypt(PanelUnderTest.Get("LTINFO")));
            }
        }

        [Fact]
        public void WrongPasswordShowsTheFailureAndStoresNothing()
        {
            using (FixedServer server = StartService())
            {
                PanelUnderTest.Prepare(server);
                PanelUnderTest.OnSta(() =>
                {
                    using (PanelUnderTest panel = new PanelUnderTest())
                    {
                        panel.Movie("isReady");
                        panel.Movie("callLogin", "alice", "wrong");

                        // The failure dialog is closed by the harness timer and recorded in
                        // Dialogs.
                        Assert.True(panel.WaitFor(() => panel.Dialogs.Count > 0), panel.MovieCalls);
                        Assert.DoesNotContain("updatePanelInfo", panel.MovieCalls);
                    }
                });
                // With the gateway request refused, no token may ever be requested.
                Assert.DoesNotContain(server.Requests, r => r.StartsWith("/member/requesttoken/"));
                // The values stay as Prepare left them.
                Assert.Equal("", PanelUnderTest.Get("USERID"));
                Assert.Equal("", PanelUnderTest.Get("USERPASSWORD"));
            }
        }

        [Fact]
        public void OtpAccountIsAskedForItsCodeAndSignsInWithIt()
        {
            using (FixedServer server = StartService())
            {
                PanelUnderTest.Prepare(server);
                PanelUnderTest.OnSta(() =>
                {
                    using (PanelUnderTest panel = new PanelUnderTest())
                    {
                        panel.Movie("isReady");
                        panel.Movie("callLogin", "bob", "secret");
                        Assert.True(panel.WaitFor(() => panel.MovieCalls.Contains("showOTP")), panel.MovieCalls);
                        // Before the code is given, the panel must ask for it with "unlock" and
                        // send no panel info.
                        Assert.Contains("<invoke name=\"showOTP\" returntype=\"xml\"><arguments><string>unlock</string>", panel.MovieCalls);
                        Assert.DoesNotContain("updatePanelInfo", panel.MovieCalls);

                        panel.Movie("callOTP", "123456");

                        Assert.True(panel.WaitFor(() => panel.MovieCalls.Contains("updatePanelInfo")), panel.MovieCalls);
                        Assert.Contains("&lt;account&gt;bob&lt;/account&gt;", panel.MovieCalls);
                        // After sign-in, the code prompt is told to close.
                        Assert.Contains("<invoke name=\"showOTP\" returntype=\"xml\"><arguments><string>close</string>", panel.MovieCalls);
                    }
                });
                Assert.Equal("bob", elberix::Obsaza.Utility.SimpleEncrypt.StringDecrypt(PanelUnderTest.Get("USERID")));
            }
        }

        [Theory]
        [InlineData("Pro_1TB", true)]
        [InlineData("WebStorage_Free", false)]
        public void ProEditionSignsInOnlyWithAProPackage(string package, bool signsIn)
        {
            // An empty file with this name is placed next to the test binaries for this run. The
            // finally block deletes it so later tests do not see it.
            string marker = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ASUSWSSCBackup.exe");
            File.WriteAllText(marker, "");
            try
            {
                using (FixedServer server = StartService(package))
                {
                    PanelUnderTest.Prepare(server);
                    PanelUnderTest.OnSta(() =>
                    {
                        using (PanelUnderTest panel = new PanelUnderTest())
                        {
                            // Any dialog that appears is answered with No.
                            panel.Answer = DialogResult.No;
                            panel.Movie("isReady");
                            panel.Movie("callLogin", "alice", "secret");

                            // Waits for either outcome: panel info sent, or a dialog closed.
                            Assert.True(panel.WaitFor(() => panel.MovieCalls.Contains("updatePanelInfo") || panel.Dialogs.Count > 0), panel.MovieCalls);
                            Assert.Equal(signsIn, panel.MovieCalls.Contains("&lt;account&gt;alice&lt;/account&gt;"));
                            // Without the required package, exactly one dialog appears and no
                            // account info reaches the movie.
                            Assert.Equal(signsIn ? 0 : 1, panel.Dialogs.Count);
                        }
                    });
                    Assert.Equal(signsIn ? "alice" : "", elberix::Obsaza.Utility.SimpleEncrypt.StringDecrypt(PanelUnderTest.Get("USERID")));
                }
            }
            finally
            {
                File.Delete(marker);
            }
        }

        [Fact]
        public void SaveProxySettingWritesTheSettingsItNames()
        {
            // No server is needed, because saving settings makes no requests.
            PanelUnderTest.Prepare(null);
            PanelUnderTest.OnSta(() =>
            {
                using (PanelUnderTest panel = new PanelUnderTest())
                {
                    // The bandwidth of 808 is expected back as 101, one eighth of it.
                    panel.Movie("saveProxySetting", "<setup><lang>de-de</lang><bandwidth>808</bandwidth><proxy used=\"Y\"><http>127.0.0.1</http><port>3128</port><name>office\\carol</name><password>pw</password></proxy></setup>");
                }
            });
            Assert.Equal("de-de", PanelUnderTest.Get("UserLanguage"));
            Assert.Equal("101", PanelUnderTest.Get("UploadSpeedInKbps"));
            Assert.Equal("Y", PanelUnderTest.Get("UseProxy"));
            Assert.Equal("127.0.0.1", PanelUnderTest.Get("ProxyUrl"));
            Assert.Equal("3128", PanelUnderTest.Get("ProxyPort"));
            Assert.Equal("office\\carol", PanelUnderTest.Get("ProxyUID"));
            Assert.Equal("pw", PanelUnderTest.Get("ProxyPassword"));
            // Prepare does not reset these values, so the test clears them itself for later tests.
            foreach (string name in new[] { "UserLanguage", "UploadSpeedInKbps", "ProxyUrl", "ProxyPort", "ProxyUID", "ProxyPassword" })
            {
                PanelUnderTest.Set(name, "");
            }
        }

        [Theory]
        [InlineData(DialogResult.Yes, "")]
        [InlineData(DialogResult.No, "stored")]
        public void AppLogOutClearsTheStoredCredentialsOnlyWhenConfirmed(DialogResult answer, string left)
        {
            PanelUnderTest.Prepare(null);
            // needLogin is N here, unlike the Y that Prepare writes.
            PanelUnderTest.Set("needLogin", "N");
            Environment.SetEnvironmentVariable("SystemRoot", null);
            PanelUnderTest.OnSta(() =>
            {
                using (PanelUnderTest panel = new PanelUnderTest())
                {
                    // These are plain values, compared back as plain strings after logout.
                    PanelUnderTest.Set("USERID", "stored");
                    PanelUnderTest.Set("USERPASSWORD", "stored");
                    PanelUnderTest.Set("CurrentUser", "stored");
                    panel.Answer = answer;

                    // The handler is invoked like an event handler, with a null sender.
                    panel.Call("appLogOut", null, EventArgs.Empty);

                    // Logout asks for confirmation exactly once, and the timer answers with
                    // Answer.
                    Assert.Single(panel.Dialogs);
                }
            });
            Assert.Equal(left, PanelUnderTest.Get("USERID"));
            Assert.Equal(left, PanelUnderTest.Get("USERPASSWORD"));
            Assert.Equal(left, PanelUnderTest.Get("CurrentUser"));
            // Yes clears all three values and sets needLogin to Y. No leaves them and keeps
            // needLogin at N.
            Assert.Equal(left == "" ? "Y" : "N", PanelUnderTest.Get("needLogin"));
        }
    }
}
