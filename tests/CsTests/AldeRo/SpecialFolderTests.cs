/*
 * Hands the engine the special folders the way the host program does, then checks syncing in both
 * directions. The server gets team, collaboration and project-space folders plus one folder no
 * rule names. The client's settings and rules go into the test user's BackupSetting key.
 * Reflection then sets the host's static bp to this engine and runs its two loaders. A pull must
 * fill the team and collaboration folders. A scan must then upload from the team folder and from
 * the project space, except files the space's extension and size limits exclude.
 */
using System;
using System.IO;
using System.Reflection;
using System.Text;
using Microsoft.Win32;
using Xunit;

namespace CsTests.AldeRo
{
    /// <summary>The team folder, the collaboration folders and the project spaces the client stores, as the host hands them to the engine.</summary>
    public partial class EngineTests
    {
        [Fact]
        public void SpecialFoldersTheClientStoresAreSyncedBothWaysWithinTheProjectSpaceLimits()
        {
            // Parent of the sync folder; the team, collab and spaces folders are created beside
            // it.
            string root = Path.GetDirectoryName(syncPath);
            // These folders sit under "0" rather than under the sync root.
            CloudListener.Entry team = server.Add("0", "team", true, null);
            CloudListener.Entry shared = server.Add("0", "shared", true, null);
            CloudListener.Entry unticked = server.Add("0", "other", true, null);
            CloudListener.Entry space = server.Add("0", "proj", true, null);
            server.Add(team.Id, "t.txt", false, Encoding.UTF8.GetBytes("team"));
            server.Add(shared.Id, "s.txt", false, Encoding.UTF8.GetBytes("shared"));
            server.Add(unticked.Id, "o.txt", false, Encoding.UTF8.GetBytes("unticked"));
            RegistryKey setting = Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore\" + user + @"\BackupSetting");
            setting.SetValue("MyTeamFolderID", team.Id);
            setting.SetValue("MyTeamFolderPath", Path.Combine(root, "team"));
            setting.SetValue("MyCollaborationPath", Path.Combine(root, "collab"));
            setting.CreateSubKey("Business").SetValue("MyBusinessFolderPath", Path.Combine(root, "spaces"));
            // The test relies on the last name in this semicolon-separated rule, shared_bob,
            // becoming the local folder name, as asserted below.
            setting.CreateSubKey(@"SyncRule\CollaborationRule").SetValue(shared.Id, "bob;" + shared.Id + ";1;shared;0;0;F4;" + shared.Id + ";0;;shared_bob;");
            RegistryKey rule = setting.CreateSubKey(@"Business\Rule\proj");
            rule.SetValue("EntryID", space.Id);
            rule.SetValue("EntryNameOrAlias", "proj");
            rule.SetValue("UnSyncBusinessRule", "0");
            // big.txt below is 19 bytes, over this limit, while ok.txt is 2 bytes.
            rule.SetValue("FileSizeLimit", "10");
            rule.SetValue("ExtNegative", "->exe");

            // The host type is found by its assembly-qualified name in the TorviNia assembly.
            Type host = Type.GetType("TorviNia.Program, TorviNia");
            // The host's static field is pointed at this test's engine, so the loaders configure
            // it.
            host.GetField("bp", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, bp);
            // The loaders run in this order: special folders first, then backup rules.
            foreach (string load in new[] { "LoadSpecialFolders", "LoadBackupRules" })
            {
                host.GetMethod(load, BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
            }
            bp.syncFromServer(false);

            Assert.Equal("team", File.ReadAllText(Path.Combine(root, "team", "t.txt")));
            Assert.Equal("shared", File.ReadAllText(Path.Combine(root, "collab", "shared_bob", "s.txt")));
            // "other" has no collaboration rule, so no local folder is made for it.
            Assert.Empty(Directory.GetDirectories(Path.Combine(root, "collab"), "other*"));

            File.WriteAllText(Path.Combine(root, "team", "up.txt"), "up");
            // spaces/proj is not created by the test, so the load or the pull has to have made it.
            File.WriteAllText(Path.Combine(root, "spaces", "proj", "ok.txt"), "ok");
            File.WriteAllText(Path.Combine(root, "spaces", "proj", "a.exe"), "x");
            File.WriteAllText(Path.Combine(root, "spaces", "proj", "big.txt"), "more than ten bytes");
            bp.scanSyncFolders(false);

            Assert.Equal("up", Encoding.UTF8.GetString(server.Find(team.Id, "up.txt").Data));
            Assert.NotNull(server.Find(space.Id, "ok.txt"));
            // The ->exe rule keeps a.exe off the server, and the 10 limit keeps big.txt off.
            Assert.Null(server.Find(space.Id, "a.exe"));
            Assert.Null(server.Find(space.Id, "big.txt"));
        }
    }
}
