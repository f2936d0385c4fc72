// Part of the stand-in cloud server (stubs/CloudServer): the service portal and service gateway calls
// (registration, sign-in with its OTP and captcha steps, tokens, account and package information).
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace CloudServer
{
    static class Member
    {
        public static void Register(Routes r)
        {
            r.Add("/member/requestservicegateway/", RequestServiceGateway);
            r.Add("/member/newregister/", NewRegister);
            r.Add("/member/createnewfreeaccount/", NewRegister);
            r.Add("/member/previewaccount/", PreviewAccount);
            r.Add("/member/resendregistrationemail/", ResendRegistrationEmail);
            r.Add("/member/confirmregistration/", ConfirmRegistration);
            r.Add("/member/rejectregistration/", RejectRegistration);
            r.Add("/member/updatelogin/", UpdateLogin);
            r.Add("/member/isselfactivatable/", NotActivatable);
            r.Add("/member/selfactivation/", NotActivatable);
            r.Add("/member/ishasprivilegeenabled/", IsHasPrivilegeEnabled);
            r.Add("/member/getcontactlist/", GetContactList);
            r.Add("/member/requesttoken/", RequestToken);
            r.Add("/member/obtaintoken/", RequestToken);
            r.Add("/member/acquiretoken/", RequestToken);
            r.Add("/member/getinfo/", GetInfo);
            r.Add("/member/getrefreshticket/", GetRefreshTicket);
            r.Add("/member/getuserstate/", GetUserState);
            r.Add("/member/restmemberlogin/", RestMemberLogin);
        }

        static string Password(Req r) => r.Has("hashpwd") ? r.V("hashpwd") : r.V("password");

        /// <summary>The password as a private-cloud client sends it (symmetrypwd alone): Triple DES, ECB, PKCS7,
        /// under the 24-character progkey of the same request, in Base64; "" when it can't be read.</summary>
        static string FromSymmetry(string symm, string key)
        {
            if (key.Length != 24) return "";
            try
            {
                using var des = TripleDES.Create();
                des.Key = Encoding.ASCII.GetBytes(key);
                return Encoding.UTF8.GetString(des.DecryptEcb(Convert.FromBase64String(symm), PaddingMode.PKCS7));
            }
            catch (Exception) { return ""; }
        }

        static Task RequestServiceGateway(Req r)
        {
            lock (r.Store.Sync)
            {
                var a = r.Store.FindAccount(r.V("userid"));
                // An account that signs in through Keycloak has no password here: the gateway checks its refresh ticket.
                if (!Store.PasswordMatches(a, Password(r)) && (a == null || a.OpenId == ""))
                    return r.Reply(r.Root("requestservicegateway"), "2");
                // The client shows the new terms once; its sign-in after that is the user's agreement.
                if (a.NeedConsent || a.NeedPrivacy)
                {
                    string status = a.NeedConsent ? "284" : "285";
                    if (a.NeedConsent) a.NeedConsent = false; else a.NeedPrivacy = false;
                    r.Store.Save();
                    return r.Reply(r.Root("requestservicegateway"), status);
                }
                return r.Reply(r.Root("requestservicegateway"), "0", Req.E("servicegateway", r.Host));
            }
        }

        static readonly Regex EmailFormat = new Regex(@"^[^@\s]+@[^@\s]+\.[^@\s]+$");

        /// <summary>newregister and createnewfreeaccount: a free account under the e-mail-form user id, with its
        /// confirmation mail.</summary>
        static Task NewRegister(Req r)
        {
            string root = r.Root("newregister");
            string uid = r.V("userid"), email = r.V("email"), pwd = r.V("hashpwd");
            if (uid == "") return r.Reply(root, "211");
            if (!EmailFormat.IsMatch(uid)) return r.Reply(root, "213");
            if (pwd == "") return r.Reply(root, "221");
            if (email == "") return r.Reply(root, "231");
            if (!EmailFormat.IsMatch(email)) return r.Reply(root, "233");
            lock (r.Store.Sync)
            {
                if (r.Store.FindAccount(uid) != null) return r.Reply(root, "234");
                var a = new Account { UserId = uid, Email = email, ConfirmCode = Store.NewSecret(8), Country = r.V("country"), Birthday = r.V("birthday") };
                if (r.V("language") != "") a.Language = r.V("language");
                Store.SetPassword(a, pwd);
                r.Store.S.Accounts[uid.ToLowerInvariant()] = a;
                r.Store.MySyncFolder(a);
                string confirm = ConfirmUrl(r, a, "confirmregistration"), reject = ConfirmUrl(r, a, "rejectregistration");
                r.Store.Mail(email, "Confirm your registration", "Confirm: " + confirm + "\nNot you? " + reject);
                r.Store.Save();
                return r.Reply(root, "0", Req.E("registrationuri", confirm), Req.E("rejectionuri", reject));
            }
        }

        /// <summary>Whether the chosen user id and password could take over the automatic account when one is
        /// given: 211/213 user id, 221 password, 2 automatic account unknown or its password wrong, 234 user id taken.</summary>
        static Task PreviewAccount(Req r)
        {
            string root = r.Root("previewaccount"), uid = r.V("userid"), autoUid = r.V("autouserid");
            if (uid == "") return r.Reply(root, "211");
            if (!EmailFormat.IsMatch(uid)) return r.Reply(root, "213");
            if (r.V("hashpwd") == "") return r.Reply(root, "221");
            lock (r.Store.Sync)
            {
                var auto = r.Store.FindAccount(autoUid);
                if (autoUid != "" && !Store.PasswordMatches(auto, r.V("autouserpwd"))) return r.Reply(root, "2");
                var taken = r.Store.FindAccount(uid);
                if (taken != null && taken != auto) return r.Reply(root, "234");
                return r.Reply(root, "0");
            }
        }

        static string ConfirmUrl(Req r, Account a, string action) =>
            r.BaseUrl + "/member/" + action + "/?u=" + Uri.EscapeDataString(a.UserId) + "&c=" + a.ConfirmCode;

        static Task ResendRegistrationEmail(Req r)
        {
            lock (r.Store.Sync)
            {
                string email = r.V("email");
                var a = r.Store.FindAccount(email) ?? r.Store.S.Accounts.Values.FirstOrDefault(x => string.Equals(x.Email, email, StringComparison.OrdinalIgnoreCase));
                if (!Store.PasswordMatches(a, r.V("hashpwd"))) return r.Reply(r.Root("resendregistrationemail"), "2");
                if (!a.EmailConfirmed)
                    r.Store.Mail(a.Email, "Confirm your registration", "Confirm: " + ConfirmUrl(r, a, "confirmregistration"));
                return r.Reply(r.Root("resendregistrationemail"), "0");
            }
        }

        static Task ConfirmRegistration(Req r)
        {
            lock (r.Store.Sync)
            {
                var a = r.Store.FindAccount(r.Q("u"));
                if (a == null || a.ConfirmCode != r.Q("c")) return r.Status(404, "unknown registration");
                a.EmailConfirmed = true;
                r.Store.Save();
                return r.Html("<p>The e-mail address of " + System.Net.WebUtility.HtmlEncode(a.UserId) + " is confirmed.</p>");
            }
        }

        static Task RejectRegistration(Req r)
        {
            lock (r.Store.Sync)
            {
                var a = r.Store.FindAccount(r.Q("u"));
                if (a == null || a.ConfirmCode != r.Q("c") || a.EmailConfirmed) return r.Status(404, "unknown registration");
                foreach (var e in r.Store.S.Entries.Where(kv => kv.Value.Owner == a.UserId).Select(kv => kv.Key).ToList()) r.Store.S.Entries.Remove(e);
                r.Store.S.Accounts.Remove(a.UserId.ToLowerInvariant());
                r.Store.Save();
                return r.Html("<p>The registration is removed.</p>");
            }
        }

        static Task UpdateLogin(Req r)
        {
            string root = r.Root("updatelogin");
            Task Fail(string status, string msg) => r.Reply(root, status, Req.E("message", Convert.ToBase64String(Encoding.UTF8.GetBytes(msg))));
            lock (r.Store.Sync)
            {
                var a = r.Store.FindAccount(r.V("userid"));
                if (!Store.PasswordMatches(a, r.V("hashpwd"))) return Fail("2", "wrong user id or password");
                string newId = r.V("newid"), newPwd = r.V("newpwd"), newMail = r.V("newmail");
                if (newId != "" && !string.Equals(newId, a.UserId, StringComparison.OrdinalIgnoreCase))
                {
                    if (!EmailFormat.IsMatch(newId)) return Fail("213", "the new user id is not an e-mail address");
                    if (r.Store.FindAccount(newId) != null) return Fail("234", "the new user id is taken");
                    string old = a.UserId;
                    r.Store.S.Accounts.Remove(old.ToLowerInvariant());
                    a.UserId = newId;
                    r.Store.S.Accounts[newId.ToLowerInvariant()] = a;
                    foreach (var key in r.Store.S.Entries.Keys.ToList())
                    {
                        var e = r.Store.S.Entries[key];
                        for (int i = 0; i < e.SharedWith.Count; i++) if (e.SharedWith[i] == old) e.SharedWith[i] = newId;
                        if (e.Owner != old) continue;
                        e.Owner = newId;
                        if (key.StartsWith(old + "|")) { r.Store.S.Entries.Remove(key); r.Store.S.Entries[newId + "|" + e.Id] = e; }
                    }
                    foreach (var s in r.Store.S.Sessions.Values.Where(s => s.UserId == old)) s.UserId = newId;
                }
                if (newPwd != "") Store.SetPassword(a, newPwd);
                if (newMail != "" && !string.Equals(newMail, a.Email, StringComparison.OrdinalIgnoreCase))
                {
                    if (!EmailFormat.IsMatch(newMail)) return Fail("233", "the new e-mail address is not valid");
                    a.Email = newMail;
                    a.EmailConfirmed = false;
                    r.Store.Mail(newMail, "Confirm your e-mail address", "Confirm: " + ConfirmUrl(r, a, "confirmregistration"));
                }
                r.Store.Save();
                return r.Reply(root, "0");
            }
        }

        /// <summary>No hardware bundle is registered with this stand-in, so no package can be self-activated.</summary>
        static Task NotActivatable(Req r) => r.Reply(r.Root(r.Path.Trim('/').Split('/').Last()), "2");

        /// <summary>Bundled extra storage (a privilege) is not on offer here.</summary>
        static Task IsHasPrivilegeEnabled(Req r) => r.Reply("ishasprivilegeenabled", "0", Req.E("enable", "0"));

        static Task GetContactList(Req r)
        {
            lock (r.Store.Sync)
            {
                var a = r.Store.FindAccount(r.V("userid"));
                if (!Store.PasswordMatches(a, Password(r))) return r.Reply(r.Root("getcontactlist"), "2");
                var contacts = r.Store.S.Entries.Values.Where(e => e.Owner == a.UserId).SelectMany(e => e.SharedWith).Distinct()
                    .Select(id => r.Store.FindAccount(id)).Where(c => c != null)
                    .Select(c => new XElement("contact", Req.E("userid", c.UserId), Req.E("email", c.Email), Req.E("status", "0"), Req.E("servicegateway", r.Host)));
                return r.Reply(r.Root("getcontactlist"), "0", contacts.ToArray());
            }
        }

        /// <summary>requesttoken, obtaintoken and acquiretoken: password, refresh ticket, the symmetric password
        /// (kept from an earlier sign-in, or read with the request's progkey), or a still valid token; then the lock (505), captcha and OTP steps the account needs.</summary>
        static Task RequestToken(Req r)
        {
            string root = r.Root("aaa");
            lock (r.Store.Sync)
            {
                var st = r.Store.S;
                var a = r.Store.FindAccount(r.V("userid"));
                if (a == null) return r.Reply(root, "2");
                bool ok;
                string ticket = r.V("refreshticket"), pwd = Password(r), symm = r.V("symmetrypwd"), last = r.V("token");
                if (ticket != "")
                    ok = st.RefreshTickets.TryGetValue(ticket, out var t) && t.UserId == a.UserId && t.Expires > DateTime.UtcNow;
                else if (pwd != "")
                    ok = Store.PasswordMatches(a, pwd);
                else if (symm != "")
                    ok = (a.SymmetryPwd != "" && symm == a.SymmetryPwd) || Store.PasswordMatches(a, FromSymmetry(symm, r.V("progkey")));
                else
                    ok = last != "" && r.Store.AccountOfToken(last) == a;
                if (!ok) return r.Reply(root, "2");
                if (pwd != "" && symm != "") a.SymmetryPwd = symm;
                if (a.Locked) return r.Reply(root, "505");

                if (a.NeedCaptcha && !(a.CaptchaPassed > DateTime.UtcNow))
                {
                    string vid = r.V("validateid");
                    if (vid != "" && st.Captchas.TryGetValue(vid, out var c) && c.UserId == a.UserId && c.Code == r.V("auxpassword"))
                    {
                        st.Captchas.Remove(vid);
                        a.CaptchaPassed = DateTime.UtcNow.AddMinutes(10);
                    }
                    else
                    {
                        if (vid != "") st.Captchas.Remove(vid);
                        var nc = new Captcha { ValidateId = Store.NewSecret(8), Code = Store.Digits(5), UserId = a.UserId };
                        st.Captchas[nc.ValidateId] = nc;
                        r.Store.Save();
                        return r.Reply(root, "508", Req.E("validateid", nc.ValidateId), Req.E("auxpasswordurl", r.BaseUrl + "/captcha/"));
                    }
                }
                if (a.NeedOtp)
                {
                    string given = r.Has("validateid") ? "" : r.V("auxpassword");
                    if (a.PendingOtp == "" || given != a.PendingOtp)
                    {
                        if (a.PendingOtp == "")
                        {
                            a.PendingOtp = Store.Digits(6);
                            r.Store.Mail(a.Email, "Your one-time password", "One-time password: " + a.PendingOtp);
                        }
                        r.Store.Save();
                        return r.Reply(root, "504");
                    }
                    a.PendingOtp = "";
                }
                a.CaptchaPassed = DateTime.MinValue;

                var session = (last != "" && r.Store.AccountOfToken(last) == a) ? st.Sessions[last] : r.Store.NewSession(a);
                r.Store.MySyncFolder(a);
                r.Store.Save();
                return r.Reply(root, "0", TokenContent(r, a, session.Token));
            }
        }

        /// <summary>The body of a successful sign-in, also handed out by the SAML and OpenID stand-ins.</summary>
        public static object[] TokenContent(Req r, Account a, string token)
        {
            var (used, free) = Capacity(r.Store, a);
            return new object[]
            {
                Req.E("token", token), Req.E("userid", a.UserId),
                Req.E("inforelay", r.Host), Req.E("chameleondb", r.Host), Req.E("filerelay", r.Host),
                Req.E("searchserver", r.Host), Req.E("webrelay", r.Host),
                PackageXml(a.Package),
                new XElement("accountinfo", Req.E("activateddate", a.Created.ToString("yyyy/MM/dd")), Req.E("usedcapacity", used), Req.E("freecapacity", free)),
                Req.E("isemailconfirmed", a.EmailConfirmed ? "1" : "0"),
                new XElement("content", Req.E("status", "0"), Req.E("token", token), Req.E("tokenexpiretime", DateTime.UtcNow.AddDays(1).ToString("yyyy/MM/dd HH:mm:ss"))),
            };
        }

        /// <summary>Used and free space in MB, from the stored files.</summary>
        public static (long used, long free) Capacity(Store s, Account a)
        {
            long used = (s.UsedBytes(a) + 1048575) / 1048576;
            return (used, Math.Max(0, a.Package.CapacityMB - used));
        }

        static XElement PackageXml(Package p) => new XElement("package",
            Req.E("id", p.Id), Req.E("display", p.Display), Req.E("capacity", p.CapacityMB),
            Req.E("uploadbandwidth", "0"), Req.E("downloadbandwidth", "0"), Req.E("upload", "1"), Req.E("download", "1"),
            Req.E("concurrentsession", "5"), Req.E("maxfilesize", p.MaxFileSizeMB), Req.E("sharegroup", "1"),
            Req.E("hasencryption", "0"), Req.E("expire", p.Expire), Req.E("maxbackuppc", p.MaxBackupPC), Req.E("packageattrs", p.Attrs),
            new XElement("featurelist",
                new XElement("feature", new XAttribute("name", "Create_Public_Share"), new XAttribute("enable", "1")),
                new XElement("feature", new XAttribute("name", "ransomware_detection"), new XAttribute("enable", "0"))));

        /// <summary>The key literal of the panel's SimpleEncrypt, whose UTF-8 bytes (cut or padded with zeros to
        /// 16) are the AES-128 key of the getinfo body it posts.</summary>
        const string PanelKey = "PLACEHOLDER_KEY1";

        /// <summary>The panel's body form: Base64 of a random IV followed by AES-128-CBC (PKCS7) of the UTF-8 text.</summary>
        static Aes PanelAes()
        {
            var a = Aes.Create();
            var k = new byte[16];
            var b = Encoding.UTF8.GetBytes(PanelKey);
            Array.Copy(b, k, Math.Min(b.Length, k.Length));
            a.Key = k;
            return a;
        }

        /// <summary>Reads the body in the panel's form, when the client's own form gave no XML.</summary>
        static bool PanelBody(Req r)
        {
            try
            {
                byte[] data = Convert.FromBase64String(r.Raw.Trim());
                using var a = PanelAes();
                r.X = XElement.Parse(Encoding.UTF8.GetString(a.DecryptCbc(data.AsSpan(16), data.AsSpan(0, 16))));
                r.Encrypted = false;
                return true;
            }
            catch (Exception) { return false; }
        }

        static string PanelEncrypt(string text)
        {
            using var a = PanelAes();
            byte[] iv = RandomNumberGenerator.GetBytes(16);
            return Convert.ToBase64String(iv.Concat(a.EncryptCbc(Encoding.UTF8.GetBytes(text), iv)).ToArray());
        }

        /// <summary>getinfo from the client (plain or its own encryption) or from the panel (its encryption, answered
        /// the same way); account is the package's display name.</summary>
        static Task GetInfo(Req r)
        {
            bool panel = r.X == null && PanelBody(r);
            lock (r.Store.Sync)
            {
                var a = r.Store.AccountOfToken(r.Token);
                string status = a == null ? "2" : "0";
                object[] content = Array.Empty<object>();
                if (a != null)
                {
                    var (used, free) = Capacity(r.Store, a);
                    content = new object[] { Req.E("account", a.Package.Display), PackageXml(a.Package), Req.E("usedcapacity", used), Req.E("freecapacity", free),
                        Req.E("isemailconfirmed", a.EmailConfirmed ? "1" : "0"),
                        new XElement("accountinfo", Req.E("activateddate", a.Created.ToString("yyyy/MM/dd")), Req.E("usedcapacity", used), Req.E("freecapacity", free)),
                        a.TeamFolderId == "" ? null : Req.E("teamfolderid", a.TeamFolderId) };
                }
                if (!panel) return r.Reply("getinfo", status, content);
                var x = new XElement("getinfo", Req.E("status", status), content);
                return r.Send(PanelEncrypt(x.ToString(SaveOptions.DisableFormatting)), "text/plain; charset=utf-8", status);
            }
        }

        static Task GetRefreshTicket(Req r)
        {
            lock (r.Store.Sync)
            {
                var a = r.Store.AccountOfToken(r.Token);
                if (a == null) return r.Reply(r.Root("getrefreshticket"), "2");
                var t = new Ticket { Value = Store.NewSecret(), UserId = a.UserId, Expires = DateTime.UtcNow.AddDays(30) };
                r.Store.S.RefreshTickets[t.Value] = t;
                r.Store.Save();
                return r.Reply(r.Root("getrefreshticket"), "0", Req.E("refreshticket", t.Value), Req.E("timetoliveindays", "30"));
            }
        }

        /// <summary>Sign-in with a Keycloak access token: the account linked to its identity (or holding its e-mail
        /// address, which links it), or with register=1 a new one under the e-mail-form userid; "7" when there is none.
        /// Answers the user id and a refresh ticket for the gateway's sign-in.</summary>
        static Task RestMemberLogin(Req r)
        {
            string root = r.Root("restmemberlogin"), uid = r.V("userid");
            lock (r.Store.Sync)
            {
                var st = r.Store.S;
                if (!st.OneTimes.TryGetValue(r.V("accessToken"), out var t) || t.Purpose != "access" || t.Expires < DateTime.UtcNow) return r.Reply(root, "2");
                var a = st.Accounts.Values.FirstOrDefault(x => string.Equals(x.OpenId, t.UserId, StringComparison.OrdinalIgnoreCase))
                    ?? r.Store.FindAccount(t.UserId) ?? st.Accounts.Values.FirstOrDefault(x => string.Equals(x.Email, t.UserId, StringComparison.OrdinalIgnoreCase));
                if (a == null && r.V("register") != "1") return r.Reply(root, "7");
                if (a == null)
                {
                    if (!EmailFormat.IsMatch(uid)) return r.Reply(root, "213");
                    if (r.Store.FindAccount(uid) != null) return r.Reply(root, "234");
                    a = new Account { UserId = uid, Email = uid, EmailConfirmed = true, ConfirmCode = Store.NewSecret(8), Country = r.V("country"), Birthday = r.V("birthday") };
                    if (r.V("language") != "") a.Language = r.V("language");
                    st.Accounts[uid.ToLowerInvariant()] = a;
                    r.Store.MySyncFolder(a);
                }
                a.OpenId = t.UserId;
                var ticket = new Ticket { Value = Store.NewSecret(), UserId = a.UserId, Expires = DateTime.UtcNow.AddDays(30) };
                st.RefreshTickets[ticket.Value] = ticket;
                r.Store.Save();
                return r.Reply(root, "0", Req.E("userid", a.UserId), Req.E("refreshticket", ticket.Value));
            }
        }

        static Task GetUserState(Req r)
        {
            lock (r.Store.Sync)
            {
                var a = r.Store.FindAccount(r.V("userid"));
                if (a == null) return r.Reply("getuserstate", "2");
                string sid = r.V("serviceid") == "" ? "1" : r.V("serviceid");
                return r.Reply("getuserstate", "0", new XElement("servicestate", Req.E("serviceid", sid), Req.E("userstate", "0"),
                    Req.E("extensionstarttime", ""), Req.E("extensionendtime", "")));
            }
        }
    }
}
