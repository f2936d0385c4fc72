// Part of the stand-in cloud server (stubs/CloudServer): the inforelay calls on folders and files
// (browse, find, entry information, folder tree, create, rename, move, remove, change sequences, sharing).
// Statuses: 0 done, 2 bad token, 214 name taken, 218 parent folder missing, 219 entry missing,
// 245 the followed folder is gone (change sequence).
using System.Text;
using System.Xml.Linq;

namespace CloudServer
{
    static class Files
    {
        public static void Register(Routes r)
        {
            r.Add("/folder/getmysyncfolder/", Auth(GetMySyncFolder));
            r.Add("/folder/getallchangeseq/", Auth(GetAllChangeSeq));
            r.Add("/folder/getchangeseq/", Auth(GetChangeSeq));
            r.Add("/folder/setchangeseq/", Auth(SetChangeSeq));
            r.Add("/inforelay/browsefolder/", Auth(Browse));
            r.Add("/fsentry/browse/", Auth(Browse));
            r.Add("/find/propfind/", Auth(PropFind));
            r.Add("/folder/tree/", Auth(Tree));
            r.Add("/fsentry/getentryinfo/", Auth(GetEntryInfo));
            r.Add("/fsentry/getentrypath/", Auth(GetEntryPath));
            r.Add("/fsentry/sumfoldersize/", Auth(SumFolderSize));
            r.Add("/fsentry/getsharecode/", Auth(GetShareCode));
            r.Add("/folder/create/", Auth(Create));
            r.Add("/folder/rename/", Auth((q, a) => Rename(q, a, true)));
            r.Add("/file/rename/", Auth((q, a) => Rename(q, a, false)));
            r.Add("/folder/move/", Auth((q, a) => Move(q, a, true)));
            r.Add("/file/move/", Auth((q, a) => Move(q, a, false)));
            r.Add("/folder/remove/", Auth((q, a) => Remove(q, a, true)));
            r.Add("/file/remove/", Auth((q, a) => Remove(q, a, false)));
            r.Add("/file/setclientunrecoverablefiles/", Auth(SetUnrecoverable));
            r.Add("/folder/setsharingacl/", Auth(SetSharingAcl));
            r.Add("/folder/getsharedfolderlist/", Auth(GetSharedFolderList));
            r.Add("/groupawareentry/listacls/", Auth(ListAcls));
        }

        /// <summary>Runs the call under the store lock for the account the token names, or answers status 2.</summary>
        static Func<Req, Task> Auth(Func<Req, Account, Task> h) => r =>
        {
            lock (r.Store.Sync)
            {
                var a = r.Store.AccountOfToken(r.Token);
                if (a == null) return r.Reply(r.Root(r.Path.Trim('/').Split('/').Last()), "2");
                return h(r, a);
            }
        };

        static XElement Scrip(Account a) => Req.E("scrip", a.ChangeCounter);
        static Task Ok(Req r, Account a, string root, params object[] content) => r.Reply(r.Root(root), "0", Scrip(a), content);
        static Task No(Req r, string root, string status) => r.Reply(r.Root(root), status);

        public static string B64(string s) => Convert.ToBase64String(Encoding.UTF8.GetBytes(s ?? ""));
        public static string UnB64(string s)
        {
            try { return Encoding.UTF8.GetString(Convert.FromBase64String(s)); }
            catch (FormatException) { return s; }
        }

        static long Epoch(DateTime t) => (long)(t - DateTime.UnixEpoch).TotalSeconds;

        /// <summary>The attribute the client stored, or one made from the entry's times.</summary>
        public static XElement Attribute(Entry e)
        {
            if (!string.IsNullOrEmpty(e.Attribute))
            {
                try { return XElement.Parse("<attribute>" + e.Attribute + "</attribute>"); }
                catch (System.Xml.XmlException) { }
            }
            return new XElement("attribute", Req.E("creationtime", Epoch(e.Created)), Req.E("lastaccesstime", Epoch(e.Modified)), Req.E("lastwritetime", Epoch(e.Modified)));
        }

        public static string AttributeText(XElement attr) => attr == null ? "" : string.Concat(attr.Nodes().Select(n => n.ToString(SaveOptions.DisableFormatting)));

        /// <summary>Two hex digits, create/read/write/delete bits for one's own entries and for others': a member
        /// of a shared folder has all rights on what it puts there and may read the rest.</summary>
        static string Privilege(Entry e, Account a) => e.Owner == a.UserId ? "FF" : "F4";

        public static XElement EntryXml(Entry e, Account a)
        {
            var x = new XElement(e.IsFolder ? "folder" : "file",
                Req.E("id", e.Id), Req.E("display", B64(e.Name)), Req.E(e.IsFolder ? "rawfoldername" : "rawfilename", e.Name),
                Attribute(e), Req.E("privilege", Privilege(e, a)), Req.E("contributor", e.Owner),
                Req.E("isencrypted", e.IsEncrypted ? "1" : "0"), Req.E("isbackup", e.IsBackup ? "1" : "0"),
                Req.E("createdtime", Epoch(e.Created)), Req.E("lastmodifiedtime", Epoch(e.Modified)));
            if (!e.IsFolder)
                x.Add(Req.E("size", e.Size), Req.E("isinfected", "0"), Req.E("isprivacyrisk", "0"), Req.E("isprivacysuspect", "0"), Req.E("headversion", e.HeadVersion));
            return x;
        }

        static Task GetMySyncFolder(Req r, Account a)
        {
            var f = r.Store.MySyncFolder(a);
            r.Store.Save();
            return Ok(r, a, "getmysyncfolder", Req.E("id", f.Id));
        }

        static Task GetAllChangeSeq(Req r, Account a)
        {
            r.Store.MySyncFolder(a);
            var list = new List<object> { Req.E("syncinterval", "60") };
            foreach (var id in a.TrackedFolders.Distinct())
            {
                var f = r.Store.Find(a, id);
                if (f != null) list.Add(new XElement("syncfolder", Req.E("folderid", f.Id), Req.E("changeseq", f.ChangeSeq)));
            }
            r.Store.Save();
            return Ok(r, a, "getallchangeseq", list.ToArray());
        }

        static Task GetChangeSeq(Req r, Account a)
        {
            var f = r.Store.Find(a, r.V("folderid"));
            if (f == null || !f.IsFolder) return No(r, "getchangeseq", "245");
            return Ok(r, a, "getchangeseq", Req.E("changeseq", f.ChangeSeq));
        }

        /// <summary>Registers a folder whose change sequence the client follows; getallchangeseq lists it from then on.</summary>
        static Task SetChangeSeq(Req r, Account a)
        {
            var f = r.Store.Find(a, r.V("folderid"));
            if (f == null || !f.IsFolder) return No(r, "setchangeseq", "219");
            if (!a.TrackedFolders.Contains(f.Id)) a.TrackedFolders.Add(f.Id);
            r.Store.Save();
            return Ok(r, a, "setchangeseq", Req.E("changeseq", f.ChangeSeq));
        }

        static Task Browse(Req r, Account a)
        {
            var f = r.Store.Find(a, r.V("folderid"));
            if (f == null || !f.IsFolder) return No(r, "browse", "219");
            var items = r.Store.Children(f).OrderBy(e => e.IsFolder ? 0 : 1).ThenBy(e => e.Name, StringComparer.OrdinalIgnoreCase).ToList();
            string type = r.V("type").ToLowerInvariant();
            if (type.Contains("folder")) items = items.Where(e => e.IsFolder).ToList();
            else if (type.Contains("file")) items = items.Where(e => !e.IsFolder).ToList();
            int total = items.Count;
            int size = int.TryParse(r.V("pagesize"), out var ps) && ps > 0 ? ps : Math.Max(total, 1);
            int page = int.TryParse(r.V("pageno"), out var pn) && pn > 0 ? pn : 1;
            var shown = items.Skip((page - 1) * size).Take(size);
            var body = new List<object>
            {
                new XElement("page", Req.E("pageno", page), Req.E("pagesize", size), Req.E("totalcount", total), Req.E("hasnextpage", page * size < total ? "1" : "0")),
            };
            body.AddRange(shown.Select(e => EntryXml(e, a)));
            return Ok(r, a, "browse", body.ToArray());
        }

        /// <summary>folder/tree: the subfolders of folderid, level levels deep, as entries/entry (folderid, display, entries).</summary>
        static Task Tree(Req r, Account a)
        {
            var f = r.Store.Find(a, r.V("folderid"));
            if (f == null || !f.IsFolder) return No(r, "tree", "219");
            return Ok(r, a, "tree", TreeEntries(r, f, int.TryParse(r.V("level"), out var l) && l > 0 ? l : 1));
        }

        static XElement TreeEntries(Req r, Entry folder, int level) =>
            new XElement("entries", r.Store.Children(folder).Where(e => e.IsFolder).OrderBy(e => e.Name, StringComparer.OrdinalIgnoreCase)
                .Select(e => new XElement("entry", Req.E("folderid", e.Id), Req.E("display", B64(e.Name)), level > 1 ? TreeEntries(r, e, level - 1) : null)));

        static Task PropFind(Req r, Account a)
        {
            var parent = r.Store.Find(a, r.V("parent"));
            string name = UnB64(r.V("find")), type = r.V("type");
            bool? isFolder = type == "system.folder" ? true : type == "system.file" ? false : (bool?)null;
            var e = parent == null ? null : r.Store.ChildNamed(parent, name, isFolder);
            if (e == null) return Ok(r, a, "propfind", Req.E("type", "system.notfund"), Req.E("id", ""));
            return Ok(r, a, "propfind", Req.E("type", e.IsFolder ? "system.folder" : "system.file"), Req.E("id", e.Id),
                Req.E("isencrypted", e.IsEncrypted ? "1" : "0"), Attribute(e), Req.E("size", e.Size));
        }

        static Task GetEntryInfo(Req r, Account a)
        {
            var e = r.Store.Find(a, r.V("entryid"));
            if (e == null) return No(r, "getentryinfo", "219");
            return Ok(r, a, "getentryinfo", Req.E("isfolder", e.IsFolder ? "1" : "0"), Req.E("display", B64(e.Name)), Req.E("parent", e.Parent),
                Req.E("isbackup", e.IsBackup ? "1" : "0"), Attribute(e), Req.E("mimetype", e.IsFolder ? "" : Mime(e.Name)),
                Req.E("isinfected", "0"), Req.E("filesize", e.Size), Req.E("size", e.Size), Req.E("ishidden", "0"),
                Req.E("headversion", e.HeadVersion), Req.E("createdtime", Epoch(e.Created)),
                Req.E("lastmodifiedtime", Epoch(e.Modified)));
        }

        static string Mime(string name) => Path.GetExtension(name ?? "").ToLowerInvariant() switch
        {
            ".txt" => "text/plain", ".jpg" or ".jpeg" => "image/jpeg", ".png" => "image/png", ".pdf" => "application/pdf",
            _ => "application/octet-stream",
        };

        static Task GetEntryPath(Req r, Account a)
        {
            var e = r.Store.Find(a, r.V("entryid"));
            if (e == null) return No(r, "getentrypath", "219");
            var ids = new List<string>(); var names = new List<string>();
            for (var p = r.Store.Parent(e); p != null; p = r.Store.Parent(p)) { ids.Insert(0, p.Id); names.Insert(0, p.Name); }
            return Ok(r, a, "getentrypath", Req.E("ancestorid", string.Join("/", ids)), Req.E("ancestorname", string.Join("/", names)));
        }

        static Task SumFolderSize(Req r, Account a)
        {
            var f = r.Store.Find(a, r.V("folderid"));
            if (f == null || !f.IsFolder) return No(r, "sumfoldersize", "219");
            var (files, folders, bytes) = r.Store.Sum(f);
            return Ok(r, a, "sumfoldersize", Req.E("filecount", files), Req.E("foldercount", folders), Req.E("size", bytes));
        }

        static Task GetShareCode(Req r, Account a)
        {
            var e = r.Store.Find(a, r.V("entryid"));
            if (e == null) return No(r, "getsharecode", "219");
            if (e.ShareCode == "") e.ShareCode = Store.NewSecret(6);
            e.SharePassword = r.V("password");
            r.Store.Save();
            return Ok(r, a, "getsharecode", Req.E("uri", r.BaseUrl + "/navigate/s/" + e.ShareCode), Req.E("ispasswordneeded", e.SharePassword == "" ? "0" : "1"));
        }

        static Task Create(Req r, Account a)
        {
            var parent = r.Store.Find(a, r.V("parent"));
            if (parent == null || !parent.IsFolder) return No(r, "create", "218");
            string name = UnB64(r.V("display"));
            if (name.Trim() == "") return No(r, "create", "218");
            var existing = r.Store.ChildNamed(parent, name);
            if (existing != null) return r.Reply(r.Root("create"), "214", Scrip(a), Req.E("id", existing.Id));
            var e = r.Store.AddEntry(a, parent, name, true);
            e.IsEncrypted = r.V("isencrypted") == "1";
            e.Attribute = AttributeText(r.X?.Element("attribute"));
            r.Store.Save();
            return Ok(r, a, "create", Req.E("id", e.Id));
        }

        static Task Rename(Req r, Account a, bool folder)
        {
            var e = r.Store.Find(a, r.V("id"));
            if (e == null || e.IsFolder != folder || Store.IsSystemId(e.Id)) return No(r, "rename", "219");
            string name = UnB64(r.V("display"));
            var parent = r.Store.Parent(e);
            var clash = parent == null ? null : r.Store.ChildNamed(parent, name);
            if (clash != null && clash != e) return No(r, "rename", "214");
            e.Name = name;
            if (r.Has("isencrypted")) e.IsEncrypted = r.V("isencrypted") == "1";
            r.Store.Touch(parent ?? e);
            r.Store.Save();
            return Ok(r, a, "rename");
        }

        static Task Move(Req r, Account a, bool folder)
        {
            var e = r.Store.Find(a, r.V("id"));
            if (e == null || e.IsFolder != folder || Store.IsSystemId(e.Id)) return No(r, "move", "219");
            var target = r.Store.Find(a, r.V("parent"));
            if (target == null || !target.IsFolder || r.Store.IsInside(target, e)) return No(r, "move", "218");
            var clash = r.Store.ChildNamed(target, e.Name);
            if (clash != null && clash != e) return No(r, "move", "214");
            var old = r.Store.Parent(e);
            e.Parent = target.Id;
            if (old != null) r.Store.Touch(old);
            r.Store.Touch(target);
            r.Store.Save();
            return Ok(r, a, "move");
        }

        static Task Remove(Req r, Account a, bool folder)
        {
            var e = r.Store.Find(a, r.V("id"));
            if (e == null || e.IsFolder != folder || Store.IsSystemId(e.Id)) return No(r, "remove", "219");
            var parent = r.Store.Parent(e);
            if (folder && r.V("ischildonly") == "1")
            {
                foreach (var c in r.Store.Children(e).ToList()) r.Store.RemoveTree(c);
                r.Store.Touch(e);
            }
            else
            {
                r.Store.RemoveTree(e);
                a.TrackedFolders.Remove(e.Id);
                if (parent != null) r.Store.Touch(parent);
            }
            r.Store.Save();
            return Ok(r, a, "remove");
        }

        static Task SetUnrecoverable(Req r, Account a)
        {
            var ids = (r.X?.Elements("fileid") ?? Enumerable.Empty<XElement>()).Select(x => x.Value.Trim()).ToList();
            foreach (var id in ids)
            {
                var e = r.Store.Find(a, id);
                if (e != null && !e.IsFolder) e.Unrecoverable = true;
            }
            r.Store.Save();
            return Ok(r, a, "setclientunrecoverablefiles");
        }

        /// <summary>Shares a folder with the contacts named; each gets a message-centre entry.</summary>
        static Task SetSharingAcl(Req r, Account a)
        {
            var f = r.Store.Find(a, r.V("folder"));
            if (f == null || !f.IsFolder || f.Owner != a.UserId) return No(r, "setsharingacl", "219");
            var named = (r.X?.Elements("contact") ?? Enumerable.Empty<XElement>()).Select(c => (c.Element("userid")?.Value ?? c.Value).Trim()).Where(s => s != "").ToList();
            foreach (var uid in named)
            {
                var c = r.Store.FindAccount(uid);
                if (c == null || c == a || f.SharedWith.Contains(c.UserId)) continue;
                f.SharedWith.Add(c.UserId);
                Extras.Notify(r.Store, c, f, a);
            }
            r.Store.Save();
            return Ok(r, a, "setsharingacl");
        }

        static Task GetSharedFolderList(Req r, Account a)
        {
            var shared = r.Store.S.Entries.Values.Where(e => e.IsFolder && e.Owner == a.UserId && e.SharedWith.Count > 0).Select(e => EntryXml(e, a));
            return Ok(r, a, "getsharedfolderlist", shared.ToArray());
        }

        /// <summary>Folders shared with this account by others; with clientset projectspace, the account's project spaces.</summary>
        static Task ListAcls(Req r, Account a)
        {
            bool projects = r.V("clientset") == "projectspace";
            var list = r.Store.S.Entries.Values.Where(e => projects ? a.ProjectSpaceIds.Contains(e.Id) : e.SharedWith.Contains(a.UserId)).Select(e => new XElement("entry",
                Req.E("userid", e.Owner), Req.E("entryid", e.Id), Req.E("isfolder", e.IsFolder ? "1" : "0"), Req.E("rawentryname", e.Name),
                Req.E("ispasswordaccess", "0"), Req.E("nonmemberprivilege", "0"), Req.E("privilege", Privilege(e, a)),
                Req.E("rootfolderid", e.Id), Req.E("isbulletin", "0"), Req.E("markid", ""), Req.E("alias", e.Name),
                Req.E("quota", "0"), Req.E("used", r.Store.Sum(e).bytes), Req.E("filesizelimit", e.FileSizeLimit),
                e.ExtPositive.Select(x => new XElement("bind", Req.E("fileext", x), Req.E("ispositive", "1"))),
                e.ExtNegative.Select(x => new XElement("bind", Req.E("fileext", x), Req.E("ispositive", "0"))),
                Req.E("projectexpiredtime", "2050/01/01")));
            return Ok(r, a, "listacls", list.ToArray());
        }
    }
}
