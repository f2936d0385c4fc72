/*
 * Sets up, for each test, a BulkProcess wired to its own CloudListener and a fresh registry user,
 * and restores the shared CurrentUser value on Dispose. The tests here cover the basic flows. A
 * scan uploads files and folders, a pull downloads them, and size limits land in the problem list.
 * A download of the wrong size is dropped. Cloud checks report moved entries, password statuses
 * end the session, Preferences map onto the client key, and the stored password is read back. The
 * collection keeps these tests from running in parallel, because CurrentUser is one value shared
 * by all of them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Microsoft.Win32;
using RalvoRio;
using RalvoRio.Yostore;
using WeldeBex;
using Xunit;

namespace CsTests.AldeRo
{
    /// <summary>The engine's registry keys are shared with other tests' keys: run alone.</summary>
    [CollectionDefinition("AldeRo engine", DisableParallelization = true)]
    public class EngineCollection
    {
    }

    /// <summary>
    /// The sync engine as its host sets it up, against a test listener. Each test signs in as a
    /// user of its own, so the registry values and mirror files of one test never meet another's.
    /// </summary>
    [Collection("AldeRo engine")]
    public partial class EngineTests : IDisposable
    {
        /// <summary>
        /// One listener per test; its Url becomes every server URL below.
        /// </summary>
        private readonly CloudListener server = new CloudListener();
        /// <summary>
        /// For example "t" plus 12 hex digits of a new GUID; this name keys the user's registry
        /// subkeys and its temp folder.
        /// </summary>
        private readonly string user = "t" + Guid.NewGuid().ToString("N").Substring(0, 12);
        private readonly string syncPath;
        private readonly BulkProcess bp;
        /// <summary>
        /// Holds the CurrentUser value that was there before the test, read with "" as the default
        /// when it is absent; Dispose writes it back.
        /// </summary>
        private readonly object previousUser;

        public EngineTests()
        {
            // The path has the form <temp>/<user>/mysyncfolder; other tests put docs, team, collab
            // and spaces in its parent.
            syncPath = Path.Combine(Path.GetTempPath(), user, "mysyncfolder");
            Directory.CreateDirectory(syncPath);
            previousUser = Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore").GetValue("CurrentUser", "");
            // Code that reads CurrentUser now resolves its per-user keys under this test's user.
            Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore").SetValue("CurrentUser", user);
            Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore\" + user + @"\BackupRule").SetValue(syncPath, "1");
            PublicFunction pf = new PublicFunction("0", true);
            LogHandler logger = new LogHandler("AldeRoTests");
            OverBulkProcessData obpd = new OverBulkProcessData();
            ServerURL surl = new ServerURL();
            // The gateway, info-relay and web-relay lists all point at the same listener, so every
            // request the engine makes reaches it.
            surl.ServiceGatewayURL = server.Url;
            surl.ininfoRelayURL.Add(server.Url);
            surl.inwebRelayURL.Add(server.Url);
            bp = new BulkProcess(ref obpd, ref surl, ref pf, ref logger);
            bp.userID = user;
            bp.tokenString = "tk";
            // "0" lets uploads reach the server; FileTooBigIsNotUploadedAndIsListed sets "1" to
            // get a refusal before any request.
            bp.maxfilesize = "0";
            bp.mainSyncFolder = "MySyncFolder";
            bp.mainSyncFolderPath = syncPath;
            // Set to an empty list rather than left null.
            bp.lostFileList = new List<string>();
        }

        public void Dispose()
        {
            server.Dispose();
            // Only CurrentUser and the two password flags in the shared key are reset; the test
            // user's own subkeys stay in place.
            Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore").SetValue("CurrentUser", previousUser);
            RegistryKey shared = Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore");
            shared.DeleteValue("NeedResetPassword", false);
            shared.DeleteValue("PasswordTimeout", false);
        }

        private RegistryKey UserKey(string sub)
        {
            // Opens or creates the subkey under the ECAREME branch, not the OBSAZA branch that the
            // other helpers use.
            return Registry.CurrentUser.CreateSubKey(@"Software\ECAREME\OmniStore\YoStore\" + user + sub);
        }

        [Fact]
        public void ScanUploadsNewFilesAndFolders()
        {
            File.WriteAllText(Path.Combine(syncPath, "a.txt"), "hello");
            Directory.CreateDirectory(Path.Combine(syncPath, "docs"));
            File.WriteAllText(Path.Combine(syncPath, "docs", "b.txt"), "inner");

            // The scan walks subfolders, so b.txt is found under the docs entry the scan created.
            bp.scanSyncFolders(false);

            Assert.Equal("hello", Encoding.UTF8.GetString(server.Find(CloudListener.SyncRootId, "a.txt").Data));
            CloudListener.Entry docs = server.Find(CloudListener.SyncRootId, "docs");
            Assert.True(docs.IsFolder);
            Assert.Equal("inner", Encoding.UTF8.GetString(server.Find(docs.Id, "b.txt").Data));
        }

        [Fact]
        public void SyncFromServerDownloadsServerFiles()
        {
            server.Add(CloudListener.SyncRootId, "s.txt", false, Encoding.UTF8.GetBytes("from server"));
            CloudListener.Entry folder = server.Add(CloudListener.SyncRootId, "shared", true, null);
            server.Add(folder.Id, "t.txt", false, Encoding.UTF8.GetBytes("in a folder"));

            // The pull recreates the server folder "shared" locally and fills it.
            bp.syncFromServer(false);

            Assert.Equal("from server", File.ReadAllText(Path.Combine(syncPath, "s.txt")));
            Assert.Equal("in a folder", File.ReadAllText(Path.Combine(syncPath, "shared", "t.txt")));
        }
        /// <summary>The status field of each problem-file entry under ProblemFiles\kind.</summary>
        private List<string> Problems(string kind, string path)
        {
            List<string> found = new List<string>();
            // Reads the kind subkey under ProblemFiles of the test user, creating it if it is
            // absent.
            RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore\" + user + @"\ProblemFiles\" + kind);
            foreach (string name in key.GetValueNames())
            {
                // Fields are split on char 2; field 0 is the path and field 2 the status, for
                // example "221" or "-221:1048577".
                string[] entry = ((string)key.GetValue(name)).Split((char)2);
                if (entry[0] == path) found.Add(entry[2]);
            }
            return found;
        }

        [Fact]
        public void FileTooBigIsNotUploadedAndIsListed()
        {
            string big = syncPath + "\\big.bin";
            // 1048577 bytes is one more than 1024 × 1024, so the file is larger than a limit of
            // "1" in the units this test relies on.
            File.WriteAllBytes(big, new byte[1048577]);

            bp.maxfilesize = "1";
            // The engine refuses the file itself: status 221, and no init request is made.
            Assert.Equal(221, bp.uploadFile(big, CloudListener.SyncRootId, false, false, true, false).Status);
            Assert.DoesNotContain("/webrelay/initbinaryupload/", server.Calls);
            Assert.Equal(new[] { "221" }, Problems("Sync", big));

            bp.maxfilesize = "0";
            // With no local limit, the server's init reply of 221 refuses the file instead.
            server.Forced["/webrelay/initbinaryupload/"] = "<initbinaryupload><status>221</status></initbinaryupload>";
            Assert.Equal(221, bp.uploadFile(big, CloudListener.SyncRootId, false, false, true, false).Status);
            // A server refusal is recorded as "-221:" plus the byte count, which sets it apart
            // from the local "221".
            Assert.Equal(new[] { "-221:1048577" }, Problems("Sync", big));
            Assert.Null(server.Find(CloudListener.SyncRootId, "big.bin"));
        }

        [Fact]
        public void DownloadOfWrongSizeIsNotPlaced()
        {
            CloudListener.Entry e = server.Add(CloudListener.SyncRootId, "s.txt", false, Encoding.UTF8.GetBytes("0123456789"));
            // The listener serves 5 bytes while the call below expects 10.
            server.DownloadOverride = Encoding.UTF8.GetBytes("01234");
            string local = Path.Combine(syncPath, "s.txt");

            BulkProcess.downloadFile_Return r = bp.downloadFile(local, e.Id, e.Modified, false, CloudListener.SyncRootId, "", 10, "", "", "");

            Assert.False(r.download_OK);
            Assert.Equal(BulkProcess.downloadFile_status.size_not_match, r.status);
            // The short data is not left at the target path.
            Assert.False(File.Exists(local));
        }

        [Fact]
        public void EntryMovedOnServerIsReported()
        {
            CloudListener.Entry folder = server.Add(CloudListener.SyncRootId, "f", true, null);
            CloudListener.Entry file = server.Add(folder.Id, "x.txt", false, new byte[1]);

            // The result is 1 when the entry is still in the given parent folder.
            Assert.Equal(1, bp.checkIfFileOrFolderInCloud("0", file.Id, false, folder.Id, ""));
            // The result is 2 when the parent differs, when the ID is unknown, or when
            // getentryinfo returns status 219.
            Assert.Equal(2, bp.checkIfFileOrFolderInCloud("0", file.Id, false, CloudListener.SyncRootId, ""));
            Assert.Equal(2, bp.checkIfFileOrFolderInCloud("0", "9999", false, folder.Id, ""));
            server.Forced["/fsentry/getentryinfo/"] = "<getentryinfo><status>219</status></getentryinfo>";
            Assert.Equal(2, bp.checkIfFileOrFolderInCloud("0", file.Id, false, folder.Id, ""));
        }

        [Theory]
        [InlineData("20", "PasswordTimeout")]
        [InlineData("22", "NeedResetPassword")]
        public void PasswordStatusEndsTheSession(string status, string flag)
        {
            // A stored token, so that the test can see it cleared.
            UserKey(@"\BackupSetting").SetValue("Token", "stored");
            server.Forced["/folder/getmysyncfolder/"] = "<getmysyncfolder><status>" + status + "</status></getmysyncfolder>";

            // Status 20 or 22 makes the call return an empty ID.
            Assert.Equal("", bp.getMySyncFolderID());

            // The flag goes into the shared key, which is why Dispose deletes it.
            Assert.Equal("1", Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore").GetValue(flag));
            Assert.Equal("", UserKey(@"\BackupSetting").GetValue("Token"));
        }
        [Fact]
        public void PreferencesReadAndWriteTheClientKey()
        {
            // Points Preferences at the test user so that its User paths resolve under this user's
            // key.
            global::AldeRo.Preferences.Yostore.CurrentUser = user;
            global::AldeRo.Preferences.User.BackupSetting.SyncScanInterval = "45";
            RegistryKey setting = Registry.CurrentUser.OpenSubKey(@"Software\OBSAZA\OmniStore\YoStore\" + user + @"\BackupSetting");
            // The property is written through to the OBSAZA BackupSetting key.
            Assert.Equal("45", setting.GetValue("SyncScanInterval"));

            Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore\" + user + @"\BackupSetting").SetValue("DisableSync", "1");
            // A value written directly to the registry is read back through the property.
            Assert.Equal("1", global::AldeRo.Preferences.User.BackupSetting.DisableSync);
        }

        [Fact]
        public void PasswordStoredByTheClientUnderTheSecondMachineIdIsReadPlain()
        {
            // Null is kept as "" so that the finally block can write it back.
            string previous = global::AldeRo.Preferences.Yostore.USERPASSWORD ?? "";
            CRijndael aes = new CRijndael();
            global::AldeRo.Preferences.BaseReg.PCID2 = "0011AABBCCDD";
            // The password is encrypted twice, with the outer layer keyed by PCID2, then prefixed
            // "Encrypt2:"; password has to undo both layers.
            global::AldeRo.Preferences.Yostore.USERPASSWORD = "Encrypt2:" + aes.StringEncrypt(aes.StringEncrypt("Secret123", ""), "0011AABBCCDD");
            try
            {
                Assert.Equal("Secret123", global::AldeRo.Preferences.Yostore.password);
            }
            finally
            {
                global::AldeRo.Preferences.Yostore.USERPASSWORD = previous;
            }
        }
    }
}
