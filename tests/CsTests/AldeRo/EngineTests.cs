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
    public class EngineTests : IDisposable
    {
        private readonly CloudListener server = new CloudListener();
        private readonly string user = "t" + Guid.NewGuid().ToString("N").Substring(0, 12);
        private readonly string syncPath;
        private readonly BulkProcess bp;

        public EngineTests()
        {
            syncPath = Path.Combine(Path.GetTempPath(), user, "mysyncfolder");
            Directory.CreateDirectory(syncPath);
            Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore").SetValue("CurrentUser", user);
            Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore\" + user + @"\BackupRule").SetValue(syncPath, "1");
            PublicFunction pf = new PublicFunction("0", true);
            LogHandler logger = new LogHandler("AldeRoTests");
            OverBulkProcessData obpd = new OverBulkProcessData();
            ServerURL surl = new ServerURL();
            surl.ServiceGatewayURL = server.Url;
            surl.ininfoRelayURL.Add(server.Url);
            surl.inwebRelayURL.Add(server.Url);
            bp = new BulkProcess(ref obpd, ref surl, ref pf, ref logger);
            bp.userID = user;
            bp.tokenString = "tk";
            bp.maxfilesize = "0";
            bp.mainSyncFolder = "MySyncFolder";
            bp.mainSyncFolderPath = syncPath;
            bp.lostFileList = new List<string>();
        }

        public void Dispose()
        {
            server.Dispose();
        }

        private RegistryKey UserKey(string sub)
        {
            return Registry.CurrentUser.CreateSubKey(@"Software\ECAREME\OmniStore\YoStore\" + user + sub);
        }

        [Fact]
        public void ScanUploadsNewFilesAndFolders()
        {
            File.WriteAllText(Path.Combine(syncPath, "a.txt"), "hello");
            Directory.CreateDirectory(Path.Combine(syncPath, "docs"));
            File.WriteAllText(Path.Combine(syncPath, "docs", "b.txt"), "inner");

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

            bp.syncFromServer(false);

            Assert.Equal("from server", File.ReadAllText(Path.Combine(syncPath, "s.txt")));
        }
    }
}
