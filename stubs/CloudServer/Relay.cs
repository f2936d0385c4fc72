// Part of the stand-in cloud server (stubs/CloudServer): the webrelay calls that move file contents
// (resumable binary upload, direct multipart upload, direct download from an offset).
// Statuses: 0 done, 2 bad token, 214 name taken, 218 parent missing, 219 file missing, 220 no space left,
// 221 file larger than the package allows, 271 the bytes received do not match the announced file.
using System.Security.Cryptography;
using System.Xml.Linq;

namespace CloudServer
{
    static class Relay
    {
        public static void Register(Routes r)
        {
            r.Add("/webrelay/initbinaryupload/", InitBinaryUpload);
            r.Add("/webrelay/resumebinaryupload/", ResumeBinaryUpload);
            r.Add("/webrelay/finishbinaryupload/", FinishBinaryUpload);
            r.AddPrefix("/webrelay/directupload/", DirectUpload);
            r.AddPrefix("/webrelay/directdownload/", DirectDownload);
        }

        static Task InitBinaryUpload(Req r)
        {
            const string root = "initbinaryupload";
            lock (r.Store.Sync)
            {
                var a = r.Store.AccountOfToken(r.Token);
                if (a == null) return r.Reply(root, "2");
                string tx = r.Q("tx");
                if (tx != "" && r.Store.S.Uploads.TryGetValue(tx, out var open) && open.Owner == a.UserId && open.Checksum == r.Q("sg").ToLowerInvariant())
                {
                    long have = File.Exists(r.Store.PartPath(tx)) ? new FileInfo(r.Store.PartPath(tx)).Length : 0;
                    return r.Reply(root, "0", Req.E("transid", tx), Req.E("offset", have), Latest(r, a, open.FileId));
                }
                var parent = r.Store.Find(a, r.Q("pa"));
                if (parent == null || !parent.IsFolder) return r.Reply(root, "218");
                string name = Files.UnB64(r.Q("na"));
                if (!long.TryParse(r.Q("fs"), out long size) || size < 0 || name.Trim() == "") return r.Reply(root, "271");
                if (a.Package.MaxFileSizeMB > 0 && size > a.Package.MaxFileSizeMB * 1048576L) return r.Reply(root, "221");
                string fi = r.Q("fi");
                Entry existing = null;
                if (fi != "" && fi != "system.new")
                {
                    existing = r.Store.Find(a, fi);
                    if (existing == null || existing.IsFolder) return r.Reply(root, "219");
                }
                else if (r.Store.ChildNamed(parent, name) != null) return r.Reply(root, "214");
                if (r.Store.UsedBytes(a) - (existing?.Size ?? 0) + size > a.Package.CapacityMB * 1048576L) return r.Reply(root, "220");

                var up = new Upload
                {
                    TransId = CloudServer.Store.NewSecret(), Owner = a.UserId, Parent = parent.Id, Name = name, Size = size,
                    Attribute = r.Q("at"), Checksum = r.Q("sg").ToLowerInvariant(), FileId = existing?.Id ?? "", Backup = r.Q("bk") == "1",
                };
                string blob = up.Checksum == "" ? "" : r.Store.BlobPath(up.Checksum);
                if (blob != "" && File.Exists(blob) && new FileInfo(blob).Length == size)
                {
                    var e = Store(r, a, up);
                    r.Store.Save();
                    return r.Reply(root, "0", Req.E("fileid", e.Id));
                }
                r.Store.S.Uploads[up.TransId] = up;
                File.WriteAllBytes(r.Store.PartPath(up.TransId), Array.Empty<byte>());
                r.Store.Save();
                return r.Reply(root, "0", Req.E("transid", up.TransId), Req.E("offset", 0), Latest(r, a, up.FileId));
            }
        }

        static XElement Latest(Req r, Account a, string fileId)
        {
            var e = fileId == "" ? null : r.Store.Find(a, fileId);
            return e == null ? null : Req.E("latestchecksum", e.Checksum);
        }

        static Upload OpenUpload(Req r, Account a)
        {
            return a != null && r.Store.S.Uploads.TryGetValue(r.Q("tx"), out var up) && up.Owner == a.UserId ? up : null;
        }

        static async Task ResumeBinaryUpload(Req r)
        {
            const string root = "resumebinaryupload";
            Upload up;
            bool known;
            lock (r.Store.Sync)
            {
                var a = r.Store.AccountOfToken(r.Token);
                known = a != null;
                up = OpenUpload(r, a);
            }
            if (!known) { await r.Reply(root, "2"); return; }
            if (up == null) { await r.Reply(root, "219"); return; }
            string part = r.Store.PartPath(up.TransId);
            using (var fs = new FileStream(part, FileMode.Append, FileAccess.Write))
                await r.Http.Request.Body.CopyToAsync(fs);
            if (new FileInfo(part).Length > up.Size)
            {
                lock (r.Store.Sync) { r.Store.S.Uploads.Remove(up.TransId); r.Store.Save(); }
                File.Delete(part);
                await r.Reply(root, "271");
                return;
            }
            await r.Reply(root, "0", Req.E("transid", up.TransId), Req.E("offset", new FileInfo(part).Length));
        }

        static Task FinishBinaryUpload(Req r)
        {
            const string root = "finishbinaryupload";
            lock (r.Store.Sync)
            {
                var a = r.Store.AccountOfToken(r.Token);
                if (a == null) return r.Reply(root, "2");
                var up = OpenUpload(r, a);
                if (up == null) return r.Reply(root, "219");
                string part = r.Store.PartPath(up.TransId);
                long have = new FileInfo(part).Length;
                if (have < up.Size) return r.Reply(root, "271", Req.E("offset", have));
                string sum;
                using (var fs = File.OpenRead(part)) sum = CloudServer.Store.Hex(SHA512.HashData(fs));
                r.Store.S.Uploads.Remove(up.TransId);
                if (up.Checksum != "" && up.Checksum != sum)
                {
                    File.Delete(part);
                    r.Store.Save();
                    return r.Reply(root, "271");
                }
                up.Checksum = sum;
                File.Move(part, r.Store.BlobPath(sum), true);
                var e = Store(r, a, up);
                if (e == null) { r.Store.Save(); return r.Reply(root, "218"); }
                r.Store.Save();
                return r.Reply(root, "0", Req.E("fileid", e.Id));
            }
        }

        /// <summary>Puts the finished content into the file it replaces, or into a new file in the parent folder.</summary>
        static Entry Store(Req r, Account a, Upload up)
        {
            var e = up.FileId == "" ? null : r.Store.Find(a, up.FileId);
            var parent = r.Store.Find(a, up.Parent);
            if (e == null)
            {
                if (parent == null) return null;
                e = r.Store.ChildNamed(parent, up.Name, false) ?? r.Store.AddEntry(a, parent, up.Name, false);
            }
            e.Size = up.Size;
            e.Checksum = up.Checksum;
            e.HeadVersion++;
            e.IsBackup = up.Backup;
            if (!string.IsNullOrEmpty(up.Attribute)) e.Attribute = up.Attribute;
            // A file's modified time is the last write time its client sent (seconds since 1970), else the upload's.
            string write = string.IsNullOrEmpty(up.Attribute) ? null : Files.Attribute(e).Element("lastwritetime")?.Value;
            e.Modified = long.TryParse(write, out long seconds) ? DateTime.UnixEpoch.AddSeconds(seconds) : DateTime.UtcNow;
            r.Store.Touch(r.Store.Parent(e) ?? e);
            return e;
        }

        /// <summary>POST /webrelay/directupload/&lt;token&gt;/?pa=&amp;fi=: a multipart form with the file.</summary>
        static async Task DirectUpload(Req r)
        {
            const string root = "directupload";
            string token = r.Http.Request.Path.Value.TrimEnd('/').Split('/').Last();
            var form = await r.Http.Request.ReadFormAsync();
            var file = form.Files.FirstOrDefault();
            string pa = r.Q("pa") != "" ? r.Q("pa") : form["pa"].ToString();
            string fi = r.Q("fi") != "" ? r.Q("fi") : form["fi"].ToString();
            if (file == null) { await r.Reply(root, "271"); return; }
            string tmp = Path.Combine(r.Store.DataDir, "uploads", Guid.NewGuid().ToString("N") + ".part");
            using (var fs = File.Create(tmp)) await file.CopyToAsync(fs);
            string sum;
            using (var fs = File.OpenRead(tmp)) sum = CloudServer.Store.Hex(SHA512.HashData(fs));
            string status = "0", id = "";
            lock (r.Store.Sync)
            {
                var a = r.Store.AccountOfToken(token);
                var parent = a == null ? null : r.Store.Find(a, pa);
                if (a == null) status = "2";
                else if (parent == null || !parent.IsFolder) status = "218";
                else if (a.Package.MaxFileSizeMB > 0 && file.Length > a.Package.MaxFileSizeMB * 1048576L) status = "221";
                else if (r.Store.UsedBytes(a) + file.Length > a.Package.CapacityMB * 1048576L) status = "220";
                if (status == "0")
                {
                    File.Move(tmp, r.Store.BlobPath(sum), true);
                    var up = new Upload { Owner = a.UserId, Parent = parent.Id, Name = file.FileName, Size = file.Length, Checksum = sum, FileId = fi == "system.new" ? "" : fi };
                    id = Store(r, a, up).Id;
                    r.Store.Save();
                }
            }
            if (status != "0") { File.Delete(tmp); await r.Reply(root, status); return; }
            await r.Reply(root, "0", Req.E("fileid", id));
        }

        /// <summary>GET /webrelay/directdownload/&lt;token&gt;/?fi=&lt;id&gt;[&amp;of=&lt;offset&gt;]; errors go to /?fe=&lt;reason&gt;.</summary>
        static async Task DirectDownload(Req r)
        {
            string token = r.Http.Request.Path.Value.TrimEnd('/').Split('/').Last();
            string blob = null, error = null;
            long offset = long.TryParse(r.Q("of"), out var o) && o > 0 ? o : 0;
            lock (r.Store.Sync)
            {
                var a = r.Store.AccountOfToken(token);
                var e = a == null ? null : r.Store.Find(a, r.Q("fi"));
                if (a == null) error = "token";
                else if (e == null || e.IsFolder) error = "notfound";
                else blob = e.Size == 0 ? "" : r.Store.BlobPath(e.Checksum);
            }
            if (error != null)
            {
                r.Http.Response.Redirect(r.BaseUrl + "/?fe=" + error);
                return;
            }
            r.Http.Response.ContentType = "application/octet-stream";
            if (blob == "") { r.Http.Response.ContentLength = 0; return; }
            using var fs = File.OpenRead(blob);
            offset = Math.Min(offset, fs.Length);
            fs.Position = offset;
            r.Http.Response.ContentLength = fs.Length - offset;
            await fs.CopyToAsync(r.Http.Response.Body);
        }
    }
}
