// Part of the stand-in cloud server (stubs/CloudServer): the update feeds (/gus/AWS/<feed>/) and their
// downloads. A new version is a file placed in <data>/updates/<feed>/ and named after its version
// (e.g. updates/awssync4win/3.1.0.0.exe, updates/vfe/2.0.0.0.txt); the feed offers the highest one above
// the version the client sends (v=), else it answers an empty channel ("already latest").
using System.Net;
using System.Security.Cryptography;
using System.Text;

namespace CloudServer
{
    static class Updates
    {
        /// <summary>The key the client decrypts an item's link with, as its code holds the literal
        /// (ASCII of the Base64 text "", so empty).</summary>
        static readonly string LinkKey = Encoding.ASCII.GetString(Convert.FromBase64String(""));

        public static void Register(Routes r) => r.AddPrefix("/gus/aws/", Feed);

        /// <summary>/gus/aws/&lt;feed&gt;/ answers the RSS; /gus/aws/&lt;feed&gt;/file/&lt;name&gt; sends the file.</summary>
        static async Task Feed(Req r)
        {
            string[] parts = r.Http.Request.Path.Value.Split('/', StringSplitOptions.RemoveEmptyEntries);
            string feed = parts.Length > 2 ? parts[2].ToLowerInvariant() : "";
            string dir = Path.Combine(r.Store.DataDir, "updates", feed);
            if (parts.Length == 5 && parts[3].Equals("file", StringComparison.OrdinalIgnoreCase))
            {
                string file = Directory.Exists(dir) ? Directory.GetFiles(dir).FirstOrDefault(f => Path.GetFileName(f).Equals(Uri.UnescapeDataString(parts[4]), StringComparison.OrdinalIgnoreCase)) : null;
                if (file == null) { await r.Status(404, "no such file"); return; }
                r.Http.Response.ContentType = "application/octet-stream";
                r.Http.Response.ContentLength = new FileInfo(file).Length;
                await r.Http.Response.SendFileAsync(file);
                return;
            }
            var newest = Newest(dir, r.Q("v"));
            string item = "";
            if (newest.file != null)
            {
                byte[] data = File.ReadAllBytes(newest.file);
                string uri = r.BaseUrl + "/gus/AWS/" + feed + "/file/" + Uri.EscapeDataString(Path.GetFileName(newest.file));
                string update = "<update><client_uri>" + WebUtility.HtmlEncode(uri) + "</client_uri><size>" + data.Length + "</size><md5>"
                    + Convert.ToHexString(MD5.HashData(data)).ToLowerInvariant() + "</md5></update>";
                item = "<item><title>" + newest.version + "</title><link>" + EncryptLink(update) + "</link><guid>" + newest.version
                    + "</guid><description></description></item>";
            }
            await r.Send("<?xml version=\"1.0\" encoding=\"utf-8\"?><rss version=\"2.0\"><channel><title>updates</title>" + item + "</channel></rss>", "application/rss+xml");
        }

        /// <summary>The file with the highest version in its name, if it is above the client's version.</summary>
        static (string file, Version version) Newest(string dir, string clientVersion)
        {
            if (!Directory.Exists(dir)) return (null, null);
            Version.TryParse(clientVersion, out var have);
            (string file, Version version) best = (null, null);
            foreach (string f in Directory.GetFiles(dir))
                if (Version.TryParse(Path.GetFileNameWithoutExtension(f), out var v) && (have == null || v > have) && (best.version == null || v > best.version))
                    best = (f, v);
            return best;
        }

        /// <summary>The link encryption the client reverses: AES-CBC with PKCS7 padding, key and IV the ASCII
        /// of the key repeated to at least 16 characters and cut to its last 16, Base64 text. An empty key
        /// gives no 16 characters, so no link can be made with it; the item then has an empty link, which
        /// the client reads as an error, as it reads any link it can't decrypt.</summary>
        static string EncryptLink(string text)
        {
            string k = LinkKey;
            while (k.Length < 16 && k != "") k += k;
            if (k.Length < 16) return "";
            byte[] key = Encoding.ASCII.GetBytes(k.Substring(k.Length - 16));
            using var aes = Aes.Create();
            aes.Key = key;
            return Convert.ToBase64String(aes.EncryptCbc(Encoding.UTF8.GetBytes(text), key));
        }
    }
}
