// Part of the stand-in cloud server (stubs/CloudServer): the chameleon message store, the country list,
// the mail queue, the captcha image, and the plain stand-ins for the sign-in providers (SAML, OpenID and
// Keycloak with its Google/Facebook hints and the page it sends back to, the MFA one-time ticket mail); the
// update feeds are in Updates.cs.
// The sign-in stand-ins show one plain form that checks the accounts of this server.
using System.IO.Compression;
using System.Net;
using System.Text;
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Xml.Linq;

namespace CloudServer
{
    static class Extras
    {
        const string Oidc = "/auth/realms/omnistor/protocol/openid-connect/";

        public static void Register(Routes r)
        {
            r.Add("/", Index);
            r.Add("/captcha/", CaptchaImage);
            r.Add("/chameleon/", Chameleon);
            r.Add("/system/listcountryinfo/", Countries);
            r.Add("/util/enqueuemail/", EnqueueMail);
            r.AddPrefix("/navigate/s/", SharedLink);
            r.Add("/sg/saml/enabled/", q => q.Send("true", "text/plain"));
            r.Add("/sg/saml/login/", SamlLogin);
            r.Add("/openid/login/", OpenIdLogin);
            r.Add(Oidc + "auth/", KeycloakAuth);
            r.Add(Oidc + "token/", KeycloakToken);
            r.Add(Oidc + "userinfo/", KeycloakUserInfo);
            r.Add("/omniutils/close.html/", OpenIdClose);
            r.Add("/mfa/ticket/", MfaTicket);
            r.Add("/mfa/verify/", MfaVerify);
        }

        static string H(string s) => WebUtility.HtmlEncode(s ?? "");

        /// <summary>The landing page; download errors are sent here as /?fe=reason.</summary>
        static Task Index(Req r) => r.Html(r.Q("fe") != "" ? "<p>Download failed: " + H(r.Q("fe")) + "</p>" : "<p>Cloud service stand-in.</p>");

        // ---- captcha ----
        static readonly string[] Font =
        {
            "01110100011001110101110011000101110", "00100011000010000100001000010001110", "01110100010000100010001000100011111",
            "11110000010000101110000010000111110", "00010001100101010010111110001000010", "11111100001111000001000011000101110",
            "00110010001000011110100011000101110", "11111000010001000100010000100001000", "01110100011000101110100011000101110",
            "01110100011000101111000010001001100",
        };

        /// <summary>The pending captcha code drawn as a grey-scale PNG.</summary>
        static Task CaptchaImage(Req r)
        {
            string code;
            lock (r.Store.Sync)
            {
                if (!r.Store.S.Captchas.TryGetValue(r.Q("validateid"), out var c)) return r.Status(404, "unknown captcha");
                code = c.Code;
            }
            const int scale = 4, margin = 8;
            int w = margin * 2 + code.Length * 6 * scale, h = margin * 2 + 7 * scale;
            var raw = new byte[(w + 1) * h];
            for (int y = 0; y < h; y++)
            {
                raw[y * (w + 1)] = 0;
                for (int x = 0; x < w; x++)
                {
                    byte v = 255;
                    int cx = (x - margin) / scale, cy = (y - margin) / scale;
                    if (x >= margin && y >= margin && cy < 7 && cx / 6 < code.Length && cx % 6 < 5 && Font[code[cx / 6] - '0'][cy * 5 + cx % 6] == '1') v = 0;
                    raw[y * (w + 1) + 1 + x] = v;
                }
            }
            var png = new MemoryStream();
            png.Write(new byte[] { 137, 80, 78, 71, 13, 10, 26, 10 });
            var ihdr = new byte[13];
            BigEndian(ihdr, 0, w); BigEndian(ihdr, 4, h); ihdr[8] = 8; ihdr[9] = 0;
            Chunk(png, "IHDR", ihdr);
            var z = new MemoryStream();
            using (var zs = new ZLibStream(z, CompressionLevel.Optimal, true)) zs.Write(raw);
            Chunk(png, "IDAT", z.ToArray());
            Chunk(png, "IEND", Array.Empty<byte>());
            r.Http.Response.ContentType = "image/png";
            return r.Http.Response.Body.WriteAsync(png.ToArray()).AsTask();
        }

        static void BigEndian(byte[] b, int at, int v) { b[at] = (byte)(v >> 24); b[at + 1] = (byte)(v >> 16); b[at + 2] = (byte)(v >> 8); b[at + 3] = (byte)v; }

        static void Chunk(Stream s, string type, byte[] data)
        {
            var len = new byte[4]; BigEndian(len, 0, data.Length); s.Write(len);
            var body = Encoding.ASCII.GetBytes(type).Concat(data).ToArray();
            s.Write(body);
            uint crc = 0xFFFFFFFF;
            foreach (byte b in body)
            {
                crc ^= b;
                for (int k = 0; k < 8; k++) crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xEDB88320 : crc >> 1;
            }
            var c = new byte[4]; BigEndian(c, 0, (int)~crc); s.Write(c);
        }

        // ---- chameleon message store ----
        /// <summary>A message-centre entry telling an account that a folder was shared with it.</summary>
        public static void Notify(Store s, Account to, Entry folder, Account from)
        {
            string alias = "message_to_" + to.UserId + "_notify";
            if (!s.S.Chameleon.TryGetValue(alias, out var list)) s.S.Chameleon[alias] = list = new List<JsonObject>();
            list.Add(new JsonObject
            {
                ["key"] = folder.Id + "_1_1", ["entryId"] = folder.Id, ["fname"] = Uri.EscapeDataString(folder.Name),
                ["isFolder"] = true, ["owner"] = from.UserId, ["read"] = false, ["rootFolder"] = folder.Id, ["type"] = 1,
                ["CreatedTime"] = DateTime.UtcNow.ToString("o"),
            });
        }

        /// <summary>ChameleonDB.Query, UpdateEntry, PutEntry and CreateEntrySchema, named by the X-Omni-Target header.</summary>
        static Task Chameleon(Req r)
        {
            JsonObject q;
            try { q = JsonNode.Parse(r.Body) as JsonObject ?? new JsonObject(); }
            catch (JsonException) { q = new JsonObject(); }
            string target = r.Http.Request.Headers["X-Omni-Target"].ToString();
            Task Answer(string status, JsonObject body)
            {
                r.Http.Response.Headers["X-Omni-Status"] = status;
                return r.Send(body.ToJsonString(), "text/x-omni-json-1.0");
            }
            lock (r.Store.Sync)
            {
                var a = r.Store.AccountOfToken(r.Token);
                if (a == null) return Answer("2", new JsonObject { ["Status"] = "FAILURE" });
                string alias = (string)q["AliasSchemaName"] ?? (string)q["SchemaName"] ?? "";
                var all = r.Store.S.Chameleon;
                if (!all.TryGetValue(alias, out var list)) list = new List<JsonObject>();
                switch (target)
                {
                    case "ChameleonDB.CreateEntrySchema":
                        if (!all.ContainsKey(alias)) all[alias] = list;
                        break;
                    case "ChameleonDB.PutEntry":
                        var entry = q["Entry"] as JsonObject ?? new JsonObject();
                        var copy = JsonNode.Parse(entry.ToJsonString()).AsObject();
                        copy["CreatedTime"] = DateTime.UtcNow.ToString("o");
                        if (copy["key"] == null) copy["key"] = Store.NewSecret(8);
                        list.Add(copy);
                        all[alias] = list;
                        break;
                    case "ChameleonDB.UpdateEntry":
                        string key = (string)q["EntryKey"] ?? (string)q["Key"] ?? (string)q["key"] ?? "";
                        var found = list.FirstOrDefault(e => (string)e["key"] == key);
                        if (found == null) return Answer("219", new JsonObject { ["Status"] = "FAILURE" });
                        var changes = q["Entry"] as JsonObject ?? q;
                        foreach (var kv in changes)
                            if (kv.Key is not ("SchemaName" or "AliasSchemaName" or "EntryKey" or "Key" or "key" or "Entry"))
                                found[kv.Key] = kv.Value?.DeepClone();
                        break;
                    case "ChameleonDB.Query":
                        int limit = q["Limit"] is JsonValue lv && lv.TryGetValue<int>(out var l) && l > 0 ? l : 50;
                        int start = q["LastEvaluatedEntryNumber"] is JsonValue sv && sv.TryGetValue<int>(out var st) && st > 0 ? st : 0;
                        bool desc = q["Descendant"] is JsonValue dv && dv.TryGetValue<bool>(out var d) && d;
                        var ordered = (desc ? list.AsEnumerable().Reverse() : list).ToList();
                        var page = ordered.Skip(start).Take(limit).Select(e => e.DeepClone()).ToArray();
                        int next = start + page.Length;
                        return Answer("0", new JsonObject
                        {
                            ["Status"] = "SUCCESS", ["Count"] = page.Length, ["ConcurrencyIndices"] = list.Count,
                            ["LastEvaluatedEntryNumber"] = next < ordered.Count ? next : -1, ["Entries"] = new JsonArray(page),
                        });
                    default:
                        return Answer("1", new JsonObject { ["Status"] = "FAILURE" });
                }
                r.Store.Save();
                return Answer("0", new JsonObject { ["Status"] = "SUCCESS" });
            }
        }

        static Task Countries(Req r)
        {
            string file = Path.Combine(AppContext.BaseDirectory, "countries.json");
            var list = JsonNode.Parse(File.ReadAllText(file));
            var body = new JsonObject { ["status"] = "0", ["errorMsg"] = "", ["countries"] = list };
            return r.Send(body.ToJsonString(), "application/json");
        }

        /// <summary>Mail the engine asks the service to send (big-file sharing): the sender signs in with the
        /// symmetric password kept from its sign-in, or a token.</summary>
        static Task EnqueueMail(Req r)
        {
            string root = r.Root("enqueuemail");
            lock (r.Store.Sync)
            {
                var a = r.Store.FindAccount(r.V("userid"));
                bool ok = a != null && a.SymmetryPwd != "" && r.V("symmetrypwd") == a.SymmetryPwd;
                if (!ok) a = r.Store.AccountOfToken(r.Token);
                if (a == null) return r.Reply(root, "2");
                string to = r.V("receiver");
                if (to == "") return r.Reply(root, "231");
                r.Store.Mail(to, "Message type " + r.V("type") + " from " + (r.V("sender") == "" ? a.UserId : r.V("sender")),
                    string.Concat(r.X?.Element("parameters")?.Nodes().Select(n => n.ToString()) ?? Array.Empty<string>()));
                return r.Reply(root, "0");
            }
        }

        /// <summary>The page a share code hands out: the file itself, or the names in a folder.</summary>
        static Task SharedLink(Req r)
        {
            string code = r.Path.Substring("/navigate/s/".Length).Trim('/');
            Entry e; List<string> names = null;
            lock (r.Store.Sync)
            {
                e = r.Store.S.Entries.Values.FirstOrDefault(x => x.ShareCode != "" && x.ShareCode == code);
                if (e == null) return r.Status(404, "unknown share");
                if (e.SharePassword != "" && r.Q("pwd") != e.SharePassword) return r.Html("<form method=\"get\">Password: <input name=\"pwd\" type=\"password\"><input type=\"submit\"></form>");
                if (e.IsFolder) names = r.Store.Children(e).Select(c => c.Name).ToList();
            }
            if (names != null) return r.Html("<h1>" + H(e.Name) + "</h1><ul>" + string.Concat(names.Select(n => "<li>" + H(n) + "</li>")) + "</ul>");
            r.Http.Response.ContentType = "application/octet-stream";
            r.Http.Response.Headers.ContentDisposition = "attachment; filename=\"" + e.Name.Replace("\"", "") + "\"";
            return e.Size == 0 ? Task.CompletedTask : r.Http.Response.SendFileAsync(r.Store.BlobPath(e.Checksum));
        }

        // ---- sign-in stand-ins ----
        static string Form(Req r, string title, Dictionary<string, string> hidden, string error = "") =>
            "<h1>" + H(title) + "</h1>" + (error == "" ? "" : "<p>" + H(error) + "</p>") +
            "<form method=\"post\">" + string.Concat(hidden.Select(kv => "<input type=\"hidden\" name=\"" + H(kv.Key) + "\" value=\"" + H(kv.Value) + "\">")) +
            "<p>User ID <input name=\"userid\"></p><p>Password <input name=\"password\" type=\"password\"></p><p><input type=\"submit\" value=\"Sign in\"></p></form>";

        static Dictionary<string, string> FormFields(Req r)
        {
            var d = new Dictionary<string, string>();
            foreach (var kv in Microsoft.AspNetCore.WebUtilities.QueryHelpers.ParseQuery(r.Body)) d[kv.Key] = kv.Value.ToString();
            return d;
        }

        static Account CheckForm(Req r, Dictionary<string, string> f)
        {
            var a = r.Store.FindAccount(f.GetValueOrDefault("userid"));
            return Store.PasswordMatches(a, f.GetValueOrDefault("password")) ? a : null;
        }

        static string SignInXml(Req r, Account a)
        {
            var s = r.Store.NewSession(a);
            r.Store.MySyncFolder(a);
            r.Store.Save();
            return new XElement("aaa", Req.E("status", "0"), Member.TokenContent(r, a, s.Token)).ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>SAML: the IdP form; signed in, a page with the hidden tokenInfo field (the sign-in reply, base64url).</summary>
        static Task SamlLogin(Req r)
        {
            var keep = new Dictionary<string, string> { ["RelayState"] = r.Q("RelayState") };
            if (r.Http.Request.Method != "POST") return r.Html(Form(r, "SAML sign-in (stand-in)", keep));
            var f = FormFields(r);
            lock (r.Store.Sync)
            {
                var a = CheckForm(r, f);
                if (a == null) return r.Html(Form(r, "SAML sign-in (stand-in)", new Dictionary<string, string> { ["RelayState"] = f.GetValueOrDefault("RelayState", "") }, "Wrong user ID or password."));
                string info = Convert.ToBase64String(Encoding.ASCII.GetBytes(SignInXml(r, a))).TrimEnd('=').Replace('+', '-').Replace('/', '_');
                return r.Html("<p>Signed in.</p><form><input type=\"hidden\" name=\"tokenInfo\" value=\"" + info + "\"></form>");
            }
        }

        /// <summary>OpenID of a private cloud: signed in, the browser goes to a URL holding AWSSTART&lt;reply&gt;AWSEND
        /// (proxyreturn with #s replaced by the sign-in reply).</summary>
        static Task OpenIdLogin(Req r)
        {
            var keep = new Dictionary<string, string> { ["proxyreturn"] = r.Q("proxyreturn") };
            if (r.Http.Request.Method != "POST") return r.Html(Form(r, "OpenID sign-in (stand-in)", keep));
            var f = FormFields(r);
            lock (r.Store.Sync)
            {
                var a = CheckForm(r, f);
                string ret = f.GetValueOrDefault("proxyreturn", "");
                if (a == null) return r.Html(Form(r, "OpenID sign-in (stand-in)", new Dictionary<string, string> { ["proxyreturn"] = ret }, "Wrong user ID or password."));
                if (!ret.Contains("#s")) ret = "AWSSTART#sAWSEND";
                r.Http.Response.Redirect(r.BaseUrl + "/?r=" + ret.Replace("#s", Uri.EscapeDataString(SignInXml(r, a))));
                return Task.CompletedTask;
            }
        }

        /// <summary>Keycloak code flow: the form (with kc_idp_hint google or facebook the provider's, for any e-mail
        /// address), then a redirect to redirect_uri with a one-time code.</summary>
        static Task KeycloakAuth(Req r)
        {
            bool post = r.Http.Request.Method == "POST";
            var f = post ? FormFields(r) : r.Http.Request.Query.ToDictionary(kv => kv.Key, kv => kv.Value.ToString());
            var keep = new Dictionary<string, string>();
            foreach (var k in new[] { "client_id", "redirect_uri", "state", "kc_idp_hint", "response_type", "scope" }) keep[k] = f.GetValueOrDefault(k, "");
            string hint = keep["kc_idp_hint"];
            string title = "Sign in" + (hint == "" ? "" : " with " + hint) + " (stand-in)";
            if (!post) return r.Html(Form(r, title, keep));
            lock (r.Store.Sync)
            {
                // With a provider's hint the form stands for the provider's own sign-in: any e-mail address is its identity.
                string who = hint == "" ? CheckForm(r, f)?.UserId : f.GetValueOrDefault("userid", "").Trim();
                if (string.IsNullOrEmpty(who) || (hint != "" && !who.Contains('@'))) return r.Html(Form(r, title, keep, "Wrong user ID or password."));
                // The client_id, response_type and scope kept here are only echoed back into the
                // form. Nothing checks them against a registered client. An OpenID Connect
                // authorization endpoint, by contrast, rejects an unknown client, a redirect_uri
                // not registered for it, or an unsupported response type before it signs anyone
                // in.
                var code = new OneTime { Code = Store.NewSecret(), UserId = who, Purpose = "code", Extra = keep["redirect_uri"], Expires = DateTime.UtcNow.AddMinutes(5) };
                r.Store.S.OneTimes[code.Code] = code;
                r.Store.Save();
                string sep = keep["redirect_uri"].Contains('?') ? "&" : "?";
                r.Http.Response.Redirect(keep["redirect_uri"] + sep + "code=" + code.Code + "&state=" + Uri.EscapeDataString(keep["state"]));
                return Task.CompletedTask;
            }
        }

        static Task KeycloakToken(Req r)
        {
            var f = FormFields(r);
            lock (r.Store.Sync)
            {
                var ones = r.Store.S.OneTimes;
                // The redirect_uri check passes when the form leaves that field out, because the
                // default is the stored value itself. The grant_type, client_id and client_secret
                // fields are never read. An OAuth 2.0 token endpoint, by contrast, requires
                // grant_type authorization_code and requires the same redirect_uri when one was
                // given at the auth step. The reply below also has no id_token or refresh_token,
                // where an OpenID Connect token reply for the code flow always carries an
                // id_token.
                if (!ones.TryGetValue(f.GetValueOrDefault("code", ""), out var c) || c.Purpose != "code" || c.Expires < DateTime.UtcNow || c.Extra != f.GetValueOrDefault("redirect_uri", c.Extra))
                {
                    r.Http.Response.StatusCode = 400;
                    return r.Send("{\"error\":\"invalid_grant\"}", "application/json");
                }
                ones.Remove(c.Code);
                var access = new OneTime { Code = Store.NewSecret(), UserId = c.UserId, Purpose = "access", Expires = DateTime.UtcNow.AddHours(1) };
                ones[access.Code] = access;
                r.Store.Save();
                var body = new JsonObject { ["access_token"] = access.Code, ["token_type"] = "Bearer", ["expires_in"] = 3600, ["scope"] = "openid email" };
                return r.Send(body.ToJsonString(), "application/json");
            }
        }

        static Task KeycloakUserInfo(Req r)
        {
            string bearer = r.Http.Request.Headers.Authorization.ToString();
            bearer = bearer.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) ? bearer.Substring(7).Trim() : FormFields(r).GetValueOrDefault("access_token", "");
            lock (r.Store.Sync)
            {
                string who = r.Store.S.OneTimes.TryGetValue(bearer, out var t) && t.Purpose == "access" && t.Expires > DateTime.UtcNow ? t.UserId : null;
                Account a = r.Store.FindAccount(who);
                // The 401 reply here carries only a JSON body, without the WWW-Authenticate header
                // that a bearer-token resource must send when the access token is missing or not
                // valid.
                if (who == null) { r.Http.Response.StatusCode = 401; return r.Send("{\"error\":\"invalid_token\"}", "application/json"); }
                var body = new JsonObject { ["sub"] = who, ["email"] = a?.Email ?? who, ["email_verified"] = a?.EmailConfirmed ?? true, ["preferred_username"] = a?.UserId ?? who };
                return r.Send(body.ToJsonString(), "application/json");
            }
        }

        /// <summary>The page Keycloak sends the browser back to (the client names it by a fixed host, which reaches this
        /// server through the proxy setting): it keeps the code under its state; asked with the state alone (by the
        /// waiting client), it hands that code over once, or "" while there is none.</summary>
        static Task OpenIdClose(Req r)
        {
            lock (r.Store.Sync)
            {
                string key = "state:" + r.Q("state");
                if (r.Q("code") != "")
                {
                    r.Store.S.OneTimes[key] = new OneTime { Code = r.Q("code"), Purpose = "state", Expires = DateTime.UtcNow.AddMinutes(5) };
                    r.Store.Save();
                    return r.Html("<p>Signed in. You can close this window.</p>");
                }
                if (!r.Store.S.OneTimes.Remove(key, out var c) || c.Expires < DateTime.UtcNow) return r.Send("", "text/plain");
                r.Store.Save();
                return r.Send(c.Code, "text/plain");
            }
        }

        /// <summary>MFA: mails a one-time ticket to the account and answers the delivery (target, expiry, when to ask again).</summary>
        static Task MfaTicket(Req r)
        {
            var q = JsonBody(r);
            lock (r.Store.Sync)
            {
                var a = r.Store.FindAccount(q.GetValueOrDefault("uid", q.GetValueOrDefault("userid", "")));
                if (a == null) return r.Send(new JsonObject { ["status"] = "2" }.ToJsonString(), "application/json");
                var t = new OneTime { Code = Store.Digits(6), UserId = a.UserId, Purpose = "mfa", Extra = Store.NewSecret(), Expires = DateTime.UtcNow.AddMinutes(10) };
                r.Store.S.OneTimes["mfa:" + t.Extra] = t;
                r.Store.Mail(a.Email, "Your sign-in ticket", "One-time ticket: " + t.Code);
                r.Store.Save();
                int at = a.Email.IndexOf('@');
                string target = at > 1 ? a.Email.Substring(0, 1) + new string('*', at - 1) + a.Email.Substring(at) : a.Email;
                return r.Send(new JsonObject
                {
                    ["status"] = "0", ["UID"] = a.UserId, ["target"] = target, ["midwayToken"] = t.Extra,
                    ["expiryDttmMillis"] = new DateTimeOffset(t.Expires).ToUnixTimeMilliseconds(), ["reInitHintSeconds"] = 60,
                }.ToJsonString(), "application/json");
            }
        }

        static Task MfaVerify(Req r)
        {
            var q = JsonBody(r);
            lock (r.Store.Sync)
            {
                string key = "mfa:" + q.GetValueOrDefault("midwayToken", "");
                bool ok = r.Store.S.OneTimes.TryGetValue(key, out var t) && t.Expires > DateTime.UtcNow && t.Code == q.GetValueOrDefault("onetimeTicket", "");
                if (ok) { t.Verified = true; r.Store.Save(); }
                return r.Send(new JsonObject { ["status"] = ok ? "0" : "2" }.ToJsonString(), "application/json");
            }
        }

        /// <summary>Fields of a JSON object body, or of a form body.</summary>
        static Dictionary<string, string> JsonBody(Req r)
        {
            try
            {
                if (JsonNode.Parse(r.Body) is JsonObject o) return o.ToDictionary(kv => kv.Key, kv => kv.Value?.ToString() ?? "");
            }
            catch (JsonException) { }
            return FormFields(r);
        }
    }
}
