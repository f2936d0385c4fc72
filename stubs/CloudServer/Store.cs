// Part of the stand-in cloud server (stubs/CloudServer): the stored state. Accounts, tokens, folders and
// files live in <data>/state.json, file contents in <data>/blobs (named by their SHA-512), unfinished
// uploads in <data>/uploads and mail the service would send in <data>/mail.
using System.Security.Cryptography;
using System.Text;
using System.Text.Json;
using System.Text.Json.Nodes;

namespace CloudServer
{
    class Package
    {
        public string Id = "1", Display = "FREE", Attrs = "00f01", Expire = "2099/12/31";
        public long CapacityMB = 5120, MaxFileSizeMB = 1024;
        public int MaxBackupPC = 2;
    }

    class Account
    {
        public string UserId, Email, Language = "en_US";
        public string PwdSha256, PwdMd5, PwdMd5Lower, SymmetryPwd = "";
        public bool EmailConfirmed, NeedOtp, NeedCaptcha, Locked;
        /// <summary>New terms (284) or privacy policy (285) to be agreed to at the next sign-in.</summary>
        public bool NeedConsent, NeedPrivacy;
        public string ConfirmCode, PendingOtp = "";
        public Package Package = new Package();
        public DateTime Created = DateTime.UtcNow;
        public string Country = "", Birthday = "";
        /// <summary>The Keycloak identity (its e-mail address) the account signs in with, "" when none.</summary>
        public string OpenId = "";
        public List<string> TrackedFolders = new List<string>();
        public long ChangeCounter;
        public DateTime CaptchaPassed;
        /// <summary>The team folder: the id of one of the account's folders, named in getinfo (set in state.json while the server is stopped).</summary>
        public string TeamFolderId = "";
        /// <summary>The project spaces (business accounts): ids of folders, listed by listacls with clientset projectspace (set in state.json while the server is stopped).</summary>
        public List<string> ProjectSpaceIds = new List<string>();
    }

    class Session { public string Token, UserId; public DateTime Issued; }
    class Ticket { public string Value, UserId; public DateTime Expires; }
    class Captcha { public string ValidateId, Code, UserId; }
    class OneTime { public string Code, UserId, Purpose, Extra; public DateTime Expires; public bool Verified; }

    class Entry
    {
        public string Id, Owner, Parent, Name, Attribute = "", Checksum = "", ShareCode = "", SharePassword = "";
        public bool IsFolder, IsEncrypted, IsBackup, Unrecoverable;
        public long Size, ChangeSeq;
        public int HeadVersion;
        public DateTime Created = DateTime.UtcNow, Modified = DateTime.UtcNow;
        public List<string> SharedWith = new List<string>();
        /// <summary>A project space's limits, listed by listacls (set in state.json while the server is stopped): the largest
        /// file in bytes (0 none) and the extensions allowed or refused ("bind" with ispositive 1 or 0).</summary>
        public long FileSizeLimit;
        public List<string> ExtPositive = new List<string>(), ExtNegative = new List<string>();
    }

    class Upload
    {
        public string TransId, Owner, Parent, Name, Attribute, Checksum, FileId;
        public long Size;
        public bool Backup;
    }

    class State
    {
        public long NextId = 100000;
        public Dictionary<string, Account> Accounts = new Dictionary<string, Account>();
        public Dictionary<string, Session> Sessions = new Dictionary<string, Session>();
        public Dictionary<string, Ticket> RefreshTickets = new Dictionary<string, Ticket>();
        public Dictionary<string, Captcha> Captchas = new Dictionary<string, Captcha>();
        public Dictionary<string, OneTime> OneTimes = new Dictionary<string, OneTime>();
        public Dictionary<string, Entry> Entries = new Dictionary<string, Entry>();
        public Dictionary<string, Upload> Uploads = new Dictionary<string, Upload>();
        public Dictionary<string, List<JsonObject>> Chameleon = new Dictionary<string, List<JsonObject>>();
    }

    class Store
    {
        static readonly JsonSerializerOptions Json = new JsonSerializerOptions { IncludeFields = true, WriteIndented = true };
        public readonly object Sync = new object();
        public readonly string DataDir;
        public State S;

        Store(string dir) { DataDir = dir; }

        public static Store Load(string dir)
        {
            var st = new Store(dir);
            foreach (var sub in new[] { "blobs", "uploads", "mail" })
                Directory.CreateDirectory(Path.Combine(dir, sub));
            string file = Path.Combine(dir, "state.json");
            st.S = File.Exists(file) ? JsonSerializer.Deserialize<State>(File.ReadAllText(file), Json) : new State();
            return st;
        }

        /// <summary>Writes the state; callers hold Sync.</summary>
        public void Save()
        {
            string file = Path.Combine(DataDir, "state.json");
            File.WriteAllText(file + ".tmp", JsonSerializer.Serialize(S, Json));
            File.Move(file + ".tmp", file, true);
        }

        public string BlobPath(string checksum) => Path.Combine(DataDir, "blobs", checksum);
        public string PartPath(string transId) => Path.Combine(DataDir, "uploads", transId + ".part");
        public string NewId() => (S.NextId++).ToString();

        public static string NewSecret(int bytes = 16) => Convert.ToHexString(RandomNumberGenerator.GetBytes(bytes)).ToLowerInvariant();
        public static string Digits(int n) { var sb = new StringBuilder(); for (int i = 0; i < n; i++) sb.Append(RandomNumberGenerator.GetInt32(10)); return sb.ToString(); }
        public static string Hex(byte[] b) => Convert.ToHexString(b).ToLowerInvariant();
        public static string Md5(string s) => Hex(MD5.HashData(Encoding.UTF8.GetBytes(s)));
        public static string Sha256(string s) => Hex(SHA256.HashData(Encoding.UTF8.GetBytes(s)));

        // ---- accounts ----
        public Account FindAccount(string userId)
        {
            if (string.IsNullOrEmpty(userId)) return null;
            S.Accounts.TryGetValue(userId.Trim().ToLowerInvariant(), out var a);
            return a;
        }

        public static void SetPassword(Account a, string plain)
        {
            a.PwdSha256 = Sha256(plain);
            a.PwdMd5 = Md5(plain);
            a.PwdMd5Lower = Md5(plain.ToLowerInvariant());
        }

        /// <summary>The clients send the password as typed, as MD5 of it or as MD5 of it in lower case.</summary>
        public static bool PasswordMatches(Account a, string given)
        {
            if (a == null || string.IsNullOrEmpty(given)) return false;
            string low = given.Trim().ToLowerInvariant();
            return Sha256(given) == a.PwdSha256 || low == a.PwdMd5 || low == a.PwdMd5Lower;
        }

        public Session NewSession(Account a)
        {
            var s = new Session { Token = NewSecret(), UserId = a.UserId, Issued = DateTime.UtcNow };
            S.Sessions[s.Token] = s;
            return s;
        }

        public Account AccountOfToken(string token)
        {
            if (string.IsNullOrEmpty(token) || !S.Sessions.TryGetValue(token.Trim(), out var s)) return null;
            return FindAccount(s.UserId);
        }

        public void Mail(string to, string subject, string body)
        {
            string name = DateTime.UtcNow.ToString("yyyyMMddHHmmssfff") + "-" + string.Concat((to ?? "").Split(Path.GetInvalidFileNameChars())) + ".txt";
            File.WriteAllText(Path.Combine(DataDir, "mail", name), "To: " + to + "\nSubject: " + subject + "\n\n" + body + "\n");
        }

        // ---- folders and files ----
        /// <summary>Ids such as 0, -3, -5 and system.*.home name each account's own system folders.</summary>
        public static bool IsSystemId(string id) => id == "0" || id.StartsWith("-") || id.StartsWith("system.");

        public Entry Find(Account a, string id)
        {
            if (a == null || string.IsNullOrEmpty(id)) return null;
            id = id.Trim();
            if (IsSystemId(id))
            {
                string key = a.UserId + "|" + id;
                if (!S.Entries.TryGetValue(key, out var sys))
                {
                    sys = new Entry { Id = id, Owner = a.UserId, Parent = "", Name = id, IsFolder = true };
                    S.Entries[key] = sys;
                }
                return sys;
            }
            if (S.Entries.TryGetValue(id, out var e) && (e.Owner == a.UserId || SharedWith(e, a)))
                return e;
            return null;
        }

        /// <summary>An entry in a folder shared with the account, or the shared folder itself.</summary>
        bool SharedWith(Entry e, Account a)
        {
            for (var f = e; f != null; f = Parent(f)) if (f.SharedWith.Contains(a.UserId)) return true;
            return false;
        }

        public Entry FindAnyOwner(string id) => S.Entries.TryGetValue(id ?? "", out var e) ? e : null;

        /// <summary>A system folder holds its owner's entries only; another folder also holds what the members it is shared with put in it.</summary>
        public IEnumerable<Entry> Children(Entry folder) =>
            S.Entries.Values.Where(e => (e.Owner == folder.Owner || !IsSystemId(folder.Id)) && e.Parent == folder.Id && !IsSystemId(e.Id));

        public Entry ChildNamed(Entry folder, string name, bool? isFolder = null) =>
            Children(folder).FirstOrDefault(e => string.Equals(e.Name, name, StringComparison.OrdinalIgnoreCase) && (isFolder == null || e.IsFolder == isFolder));

        public Entry Parent(Entry e)
        {
            if (string.IsNullOrEmpty(e.Parent)) return null;
            if (IsSystemId(e.Parent)) return S.Entries.TryGetValue(e.Owner + "|" + e.Parent, out var p) ? p : null;
            return S.Entries.TryGetValue(e.Parent, out var q) ? q : null;
        }

        /// <summary>A change in a folder advances its change sequence and that of every folder above it.</summary>
        public void Touch(Entry folder)
        {
            var acc = FindAccount(folder?.Owner);
            if (acc != null) acc.ChangeCounter++;
            for (var f = folder; f != null; f = Parent(f))
            {
                f.ChangeSeq++;
                f.Modified = DateTime.UtcNow;
            }
        }

        public Entry AddEntry(Account a, Entry parent, string name, bool isFolder)
        {
            var e = new Entry { Id = NewId(), Owner = a.UserId, Parent = parent.Id, Name = name, IsFolder = isFolder };
            S.Entries[e.Id] = e;
            Touch(parent);
            return e;
        }

        public void RemoveTree(Entry e)
        {
            foreach (var c in Children(e).ToList()) RemoveTree(c);
            S.Entries.Remove(e.Id);
        }

        public bool IsInside(Entry e, Entry folder)
        {
            for (var f = e; f != null; f = Parent(f)) if (f == folder) return true;
            return false;
        }

        public long UsedBytes(Account a) => S.Entries.Values.Where(e => e.Owner == a.UserId && !e.IsFolder).Sum(e => e.Size);

        public (long files, long folders, long bytes) Sum(Entry folder)
        {
            long files = 0, folders = 0, bytes = 0;
            foreach (var c in Children(folder))
            {
                if (c.IsFolder) { folders++; var s = Sum(c); files += s.files; folders += s.folders; bytes += s.bytes; }
                else { files++; bytes += c.Size; }
            }
            return (files, folders, bytes);
        }

        public Entry MySyncFolder(Account a)
        {
            var root = Find(a, "0");
            var f = ChildNamed(root, "MySyncFolder", true) ?? AddEntry(a, root, "MySyncFolder", true);
            if (!a.TrackedFolders.Contains(f.Id)) a.TrackedFolders.Insert(0, f.Id);
            return f;
        }
    }
}
