// Part of the stand-in cloud server (stubs/CloudServer): request reading, reply writing and the table of
// paths. One host serves the portal, the gateway and the relays; the replies name it as their host.
using System.IO.Compression;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using System.Xml.Linq;

namespace CloudServer
{
    /// <summary>One request: the XML body (raw, or in an xml= field as the panel sends it), the query and the reply helpers.</summary>
    class Req
    {
        public HttpContext Http;
        public Store Store;
        public string Path, Body = "";
        /// <summary>The body as it came, before any decryption.</summary>
        public string Raw = "";
        public XElement X;

        /// <summary>host:port the client used, which the replies hand back as relay and gateway hosts.</summary>
        public string Host => Http.Request.Host.Value;
        public string BaseUrl => "https://" + Host;
        public string V(string name) => X?.Element(name)?.Value?.Trim() ?? "";
        public bool Has(string name) => X?.Element(name) != null;
        public string Q(string name) => Http.Request.Query[name].ToString();
        public string Root(string fallback) => X?.Name.LocalName ?? fallback;

        /// <summary>The token from the body, the tk query field or the X-Omni-Token header.</summary>
        public string Token
        {
            get
            {
                string t = V("token");
                if (t == "") t = Q("tk");
                if (t == "") t = Http.Request.Headers["X-Omni-Token"].ToString();
                return t.Trim();
            }
        }

        /// <summary>The body came encrypted, as the client sends its plain-HTTP portal calls while its AES
        /// setting is on; the reply goes back encrypted too.</summary>
        public bool Encrypted;

        /// <summary>The client's body encryption (its AES component with the empty key): AES-CBC, key SHA-256
        /// of the empty string, the IV in front of the cipher text, Base64.</summary>
        static Aes BodyAes()
        {
            var a = Aes.Create();
            a.Key = SHA256.HashData(Array.Empty<byte>());
            return a;
        }

        static string Decrypt(byte[] data)
        {
            using var a = BodyAes();
            return Encoding.UTF8.GetString(a.DecryptCbc(data.AsSpan(16), data.AsSpan(0, 16)));
        }

        static string Encrypt(string text)
        {
            using var a = BodyAes();
            byte[] iv = RandomNumberGenerator.GetBytes(16);
            return Convert.ToBase64String(iv.Concat(a.EncryptCbc(Encoding.UTF8.GetBytes(text), iv)).ToArray());
        }

        public async Task ReadXmlAsync()
        {
            using (var sr = new StreamReader(Http.Request.Body, Encoding.UTF8))
                Raw = Body = await sr.ReadToEndAsync();
            var b64 = new byte[Body.Length];
            if (!Body.TrimStart().StartsWith("<") && Convert.TryFromBase64String(Body.Trim(), b64, out int n) && n > 16)
            {
                try { Body = Decrypt(b64[..n]); Encrypted = true; }
                catch (CryptographicException) { }
            }
            string xml = Body;
            string q = Q("xml");
            if (q != "") xml = q;
            else if (Body.StartsWith("?xml=") || Body.StartsWith("xml="))
                xml = Uri.UnescapeDataString(Body.Substring(Body.IndexOf('=') + 1).Replace('+', ' '));
            try
            {
                using var reader = XmlReader.Create(new StringReader(xml.Trim()), new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null });
                X = XElement.Load(reader);
            }
            catch (Exception)
            {
                X = null;
            }
        }

        public static XElement E(string name, object value) => new XElement(name, value ?? "");

        /// <summary>Sends an XML reply whose root is the call's name and whose first child is the status.</summary>
        public Task Reply(string root, string status, params object[] content)
        {
            var x = new XElement(root, E("status", status), content);
            return Send(x.ToString(SaveOptions.DisableFormatting), "text/xml; charset=utf-8", status);
        }

        public async Task Send(string text, string contentType, string status = null)
        {
            var resp = Http.Response;
            resp.ContentType = contentType;
            if (status != null) resp.Headers["status"] = status;
            byte[] data = Encoding.UTF8.GetBytes(Encrypted ? Encrypt(text) : text);
            if (Http.Request.Headers["X-Omni-Resp-Encoding"].ToString().Contains("gzip"))
            {
                var ms = new MemoryStream();
                using (var gz = new GZipStream(ms, CompressionLevel.Fastest, true)) gz.Write(data, 0, data.Length);
                data = ms.ToArray();
                resp.Headers.ContentEncoding = "gzip";
            }
            resp.ContentLength = data.Length;
            await resp.Body.WriteAsync(data);
        }

        public Task Html(string html) => Send("<!DOCTYPE html><html><head><meta charset=\"utf-8\"><title>Sign in</title></head><body>" + html + "</body></html>", "text/html; charset=utf-8");

        public Task Status(int code, string text = "")
        {
            Http.Response.StatusCode = code;
            return Send(text, "text/plain; charset=utf-8");
        }
    }

    class Routes
    {
        readonly Store store;
        readonly Dictionary<string, Func<Req, Task>> exact = new Dictionary<string, Func<Req, Task>>();
        readonly List<(string prefix, Func<Req, Task> handler)> prefixes = new List<(string, Func<Req, Task>)>();
        /// <summary>Calls that read their body themselves (binary or multipart).</summary>
        readonly HashSet<string> raw = new HashSet<string> { "/webrelay/resumebinaryupload/", "/webrelay/directupload/" };

        public Routes(Store s)
        {
            store = s;
            Member.Register(this);
            Files.Register(this);
            Relay.Register(this);
            Extras.Register(this);
            Updates.Register(this);
        }

        public void Add(string path, Func<Req, Task> h) => exact[path] = h;
        public void AddPrefix(string prefix, Func<Req, Task> h) => prefixes.Add((prefix, h));

        /// <summary>Lower case, single slashes, a trailing slash, and no leading /sg/ (the home-cloud gateway prefix) before another call.</summary>
        static string Normalize(string p)
        {
            p = (p ?? "/").ToLowerInvariant();
            while (p.Contains("//")) p = p.Replace("//", "/");
            if (!p.EndsWith("/")) p += "/";
            if (p.StartsWith("/sg/") && !p.StartsWith("/sg/saml/")) p = p.Substring(3);
            return p;
        }

        public async Task Handle(HttpContext http)
        {
            var r = new Req { Http = http, Store = store, Path = Normalize(http.Request.Path.Value) };
            Func<Req, Task> h = null;
            if (exact.TryGetValue(r.Path, out var e)) h = e;
            else foreach (var (prefix, handler) in prefixes) if (r.Path.StartsWith(prefix)) { h = handler; break; }
            if (h == null) { await r.Status(404, "no such call"); return; }
            bool isRaw = raw.Contains(r.Path) || r.Path.StartsWith("/webrelay/directupload/");
            if (!isRaw && !r.Path.StartsWith("/webrelay/directdownload/")) await r.ReadXmlAsync();
            await h(r);
        }
    }
}
