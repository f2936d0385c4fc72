/*
 * Runs a small HTTP server on a free loopback port and answers each request from an in-memory file
 * tree, so tests can drive the engine against it and then inspect the results. A background thread
 * in Serve takes one request at a time and records its path in Calls. It answers with status 500
 * if the path is in Failing, with a forced body if Forced has one, and otherwise with the reply
 * Handle builds. Handle dispatches on the path and reads fields from XML tags or query parameters.
 * Tree changes raise a shared change counter that success replies report, and test code reads or
 * changes the tree through Add and Find under the same Entries lock.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Web;

namespace CsTests.AldeRo
{
    /// <summary>
    /// Test listener on 127.0.0.1 for the engine's inforelay and webrelay calls: a folder tree
    /// kept in memory, one sync root "1000", and a change sequence that moves on every change.
    /// A path put in Forced is answered with the given body instead.
    /// </summary>
    internal sealed class CloudListener : IDisposable
    {
        /// <summary>
        /// One node of the tree. Parent holds the containing folder's Id, and Modified is whole
        /// seconds since the Unix epoch.
        /// </summary>
        internal sealed class Entry
        {
            public string Id, Parent, Name;
            public bool IsFolder;
            public byte[] Data = new byte[0];
            public long Modified;
        }

        public const string SyncRootId = "1000";
        public readonly string Url;
        /// <summary>
        /// Keyed by entry Id. It is also the lock that guards the tree, nextId, changeSeq and
        /// uploads, both in Handle and in calls from test code.
        /// </summary>
        public readonly Dictionary<string, Entry> Entries = new Dictionary<string, Entry>();
        /// <summary>
        /// Keyed by exact path, except that every directdownload path is looked up under the bare
        /// prefix "/webrelay/directdownload/", so one forced body covers all downloads.
        /// </summary>
        public readonly Dictionary<string, string> Forced = new Dictionary<string, string>();
        /// <summary>
        /// Holds each request path in arrival order, including failing and forced ones. Lock it
        /// before reading from the test thread.
        /// </summary>
        public readonly List<string> Calls = new List<string>();
        /// <summary>Paths answered with HTTP 500.</summary>
        public readonly HashSet<string> Failing = new HashSet<string>();
        /// <summary>Bytes to send instead of a file's content on directdownload.</summary>
        public byte[] DownloadOverride;

        private readonly HttpListener listener = new HttpListener();
        /// <summary>
        /// Holds uploads staged by initbinaryupload, keyed by the transaction id it hands out,
        /// until finishbinaryupload copies their data into the tree.
        /// </summary>
        private readonly Dictionary<string, Entry> uploads = new Dictionary<string, Entry>();
        /// <summary>
        /// Entry ids and transaction ids share this counter. For example, a first Add yields "2000"
        /// and a following init yields "tx2001".
        /// </summary>
        private int nextId = 2000;
        private int changeSeq = 1;

        public CloudListener()
        {
            // Port 0 lets the OS pick a free port. The probe is stopped so HttpListener can bind
            // that same number.
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            Url = "http://127.0.0.1:" + port;
            Entries[SyncRootId] = new Entry { Id = SyncRootId, Parent = "0", Name = "MySyncFolder", IsFolder = true };
            listener.Prefixes.Add(Url + "/");
            listener.Start();
            // A background thread does not keep the process alive. Dispose ends this loop.
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public Entry Add(string parent, string name, bool isFolder, byte[] data)
        {
            // Handle already holds this lock when it calls Add, and C# locks are reentrant, so the
            // nested lock does not block.
            lock (Entries)
            {
                Entry e = new Entry { Id = (nextId++).ToString(), Parent = parent, Name = name, IsFolder = isFolder, Modified = Now() };
                // A null argument leaves the empty array, so the entry reports size 0.
                if (data != null) e.Data = data;
                Entries[e.Id] = e;
                changeSeq++;
                return e;
            }
        }

        public Entry Find(string parent, string name)
        {
            lock (Entries)
            {
                foreach (Entry e in Entries.Values)
                {
                    // The parent must match exactly, but the name is compared ignoring case. The
                    // first match in dictionary order is returned.
                    if (e.Parent == parent && string.Equals(e.Name, name, StringComparison.OrdinalIgnoreCase)) return e;
                }
                return null;
            }
        }

        private static long Now()
        {
            return (long)(DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalSeconds;
        }

        private static string Tag(string xml, string name)
        {
            // Returns the first occurrence only, and Singleline lets the content span lines. A
            // missing tag gives "", so Tag("<id>7</id>", "id") is "7" and Tag("<x/>", "id") is "".
            Match m = Regex.Match(xml, "<" + name + ">(.*?)</" + name + ">", RegexOptions.Singleline);
            return m.Success ? m.Groups[1].Value : "";
        }

        private static string B64(string s)
        {
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(s));
        }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext ctx;
                // GetContext throws once Dispose closes the listener, which ends the thread.
                try { ctx = listener.GetContext(); } catch { return; }
                try
                {
                    byte[] body;
                    using (MemoryStream ms = new MemoryStream())
                    {
                        // The whole body is read before dispatch, because resumebinaryupload
                        // stores it as raw file data.
                        ctx.Request.InputStream.CopyTo(ms);
                        body = ms.ToArray();
                    }
                    string path = ctx.Request.Url.AbsolutePath;
                    lock (Calls) Calls.Add(path);
                    // The path is recorded first, then the throw lands in the catch below, so the
                    // reply is status 500 with no body.
                    lock (Failing) if (Failing.Contains(path)) throw new IOException(path);
                    byte[] reply;
                    string forced;
                    lock (Forced) Forced.TryGetValue(path.StartsWith("/webrelay/directdownload/") ? "/webrelay/directdownload/" : path, out forced);
                    lock (Entries)
                    {
                        // Running under the Entries lock keeps each request's tree and counter
                        // changes whole with respect to test code that calls Add or Find.
                        reply = forced != null ? Encoding.UTF8.GetBytes(forced) : Handle(path, ctx.Request.QueryString, body);
                    }
                    ctx.Response.ContentLength64 = reply.Length;
                    ctx.Response.OutputStream.Write(reply, 0, reply.Length);
                }
                catch
                {
                    // Any exception while handling, such as an unknown id key or bad base64,
                    // becomes status 500.
                    ctx.Response.StatusCode = 500;
                }
                ctx.Response.Close();
            }
        }

        private byte[] Handle(string path, System.Collections.Specialized.NameValueCollection q, byte[] body)
        {
            string xml = Encoding.UTF8.GetString(body);
            // This fragment is built before any change this request makes. With changeSeq at 5, a
            // rename replies with scrip 5 and leaves the counter at 6.
            string ok = "<status>0</status><scrip>" + changeSeq + "</scrip>";
            string r;
            switch (path)
            {
                case "/folder/getmysyncfolder/":
                    r = "<getmysyncfolder>" + ok + "<id>" + SyncRootId + "</id></getmysyncfolder>";
                    break;
                case "/folder/setchangeseq/":
                    r = "<setchangeseq>" + ok + "</setchangeseq>";
                    break;
                case "/folder/getchangeseq/":
                    r = "<getchangeseq>" + ok + "<changeseq>" + changeSeq + "</changeseq></getchangeseq>";
                    break;
                case "/folder/getallchangeseq/":
                    r = "<getallchangeseq>" + ok + "<syncinterval>60</syncinterval><syncfolder><folderid>" + SyncRootId + "</folderid><changeseq>" + changeSeq + "</changeseq></syncfolder></getallchangeseq>";
                    break;
                case "/find/propfind/":
                    {
                        // The find tag carries the base64 name, which is searched for among the
                        // children of parent.
                        Entry e = Find(Tag(xml, "parent"), Encoding.UTF8.GetString(Convert.FromBase64String(Tag(xml, "find"))));
                        string type = e == null ? "system.notfund" : e.IsFolder ? "system.folder" : "system.file";
                        r = "<propfind>" + ok + "<type>" + type + "</type><id>" + (e == null ? "" : e.Id) + "</id></propfind>";
                        break;
                    }
                case "/folder/create/":
                    {
                        string name = Encoding.UTF8.GetString(Convert.FromBase64String(Tag(xml, "display")));
                        Entry e = Find(Tag(xml, "parent"), name);
                        // A name already present under the parent gets status 214, with no id and
                        // no change. Otherwise the new folder's id is returned, and Add raises the
                        // counter.
                        r = e != null ? "<create><status>214</status></create>" : "<create>" + ok + "<id>" + Add(Tag(xml, "parent"), name, true, null).Id + "</id></create>";
                        break;
                    }
                case "/fsentry/getentryinfo/":
                    {
                        Entry e;
                        // An unknown id leaves e null, and the reply is status 218.
                        Entries.TryGetValue(Tag(xml, "entryid"), out e);
                        r = e == null ? "<getentryinfo><status>218</status></getentryinfo>"
                            : "<getentryinfo>" + ok + "<parent>" + e.Parent + "</parent><display>" + B64(e.Name) + "</display><size>" + e.Data.Length + "</size><headversion>1</headversion></getentryinfo>";
                        break;
                    }
                case "/folder/rename/":
                case "/file/rename/":
                    // An id missing from Entries throws, and the request gets status 500.
                    Entries[Tag(xml, "id")].Name = Encoding.UTF8.GetString(Convert.FromBase64String(Tag(xml, "display")));
                    changeSeq++;
                    r = "<rename>" + ok + "</rename>";
                    break;
                case "/folder/move/":
                case "/file/move/":
                    Entries[Tag(xml, "id")].Parent = Tag(xml, "parent");
                    changeSeq++;
                    r = "<move>" + ok + "</move>";
                    break;
                case "/folder/remove/":
                case "/file/remove/":
                    // Only the named entry is dropped. Its children stay in Entries with their
                    // Parent unchanged.
                    Entries.Remove(Tag(xml, "id"));
                    changeSeq++;
                    r = "<remove>" + ok + "</remove>";
                    break;
                case "/inforelay/browsefolder/":
                    {
                        StringBuilder files = new StringBuilder(), folders = new StringBuilder();
                        int count = 0;
                        foreach (Entry e in Entries.Values)
                        {
                            // Lists direct children only. Totalcount counts files and folders
                            // together, and files come before folders in the reply.
                            if (e.Parent != Tag(xml, "folderid")) continue;
                            count++;
                            if (e.IsFolder)
                                folders.Append("<folder><id>" + e.Id + "</id><display>" + B64(e.Name) + "</display><rawfoldername>" + e.Name + "</rawfoldername><privilege>FF</privilege></folder>");
                            else
                                files.Append("<file><id>" + e.Id + "</id><display>" + B64(e.Name) + "</display><rawfilename>" + e.Name + "</rawfilename><size>" + e.Data.Length + "</size><lastmodifiedtime>" + e.Modified + "</lastmodifiedtime><createdtime>" + e.Modified + "</createdtime><privilege>FF</privilege><isinfected>0</isinfected><isprivacyrisk>0</isprivacyrisk><isprivacysuspect>0</isprivacysuspect><headversion>1</headversion></file>");
                        }
                        r = "<browse>" + ok + "<page><totalcount>" + count + "</totalcount></page>" + files + folders + "</browse>";
                        break;
                    }
                case "/webrelay/initbinaryupload/":
                    {
                        // Reads fi, pa and na (a base64 name) from the query string. The staged
                        // entry stays out of Entries until finish, which looks it up by parent and
                        // name and not by this Id.
                        Entry up = new Entry { Id = q["fi"], Parent = q["pa"], Name = Encoding.UTF8.GetString(Convert.FromBase64String(q["na"])) };
                        string tx = "tx" + (nextId++);
                        uploads[tx] = up;
                        r = "<initbinaryupload>" + ok + "<transid>" + tx + "</transid></initbinaryupload>";
                        break;
                    }
                case "/webrelay/resumebinaryupload/":
                    // Each resume call replaces the staged data with this body; it does not
                    // append.
                    uploads[q["tx"]].Data = body;
                    r = "<resumebinaryupload>" + ok + "</resumebinaryupload>";
                    break;
                case "/webrelay/finishbinaryupload/":
                    {
                        Entry up = uploads[q["tx"]];
                        // An existing same-named file in the parent is overwritten and keeps its
                        // id. A new file goes through Add, so the counter rises by two in that
                        // case.
                        Entry e = Find(up.Parent, up.Name) ?? Add(up.Parent, up.Name, false, null);
                        e.Data = up.Data;
                        e.Modified = Now();
                        changeSeq++;
                        r = "<finishbinaryupload>" + ok + "<fileid>" + e.Id + "</fileid></finishbinaryupload>";
                        break;
                    }
                default:
                    if (path.StartsWith("/webrelay/directdownload/"))
                    {
                        // DownloadOverride replaces the data of every file. The "of" parameter is
                        // a byte offset: a 10-byte file with of=4 returns its last 6 bytes, and an
                        // offset past the end throws and gives 500.
                        byte[] data = DownloadOverride ?? Entries[q["fi"]].Data;
                        int offset = q["of"] == null ? 0 : int.Parse(q["of"]);
                        byte[] rest = new byte[data.Length - offset];
                        Array.Copy(data, offset, rest, 0, rest.Length);
                        return rest;
                    }
                    // Unknown paths get this body with HTTP status 200.
                    r = "<status>404</status>";
                    break;
            }
            return Encoding.UTF8.GetBytes(r);
        }

        public void Dispose()
        {
            // Closing the listener makes GetContext in Serve throw, so the serving thread returns.
            listener.Close();
        }
    }
}
