/*
 * Runs InstallAction.exe under mono, one verb at a time, from a copy in a temporary install
 * folder. Before each run, the registry is prepared the way the installer leaves it. The
 * constructor copies the program and its libraries and writes the product entry under HKLM; each
 * test then adds the keys its verb works on. Handles from Hklm and Hkcu are gathered in open and
 * closed by CloseAll before every run, so the child process sees the writes. Dispose kills sleeper
 * processes, removes the product values and any keys listed for cleanup, and deletes the temp
 * tree.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;
using Xunit;

namespace CsTests.InstallAction
{
    /// <summary>
    /// Runs InstallAction.exe with one verb, as the installer does, from a copy in a temporary
    /// install folder, against registry keys prepared the way the installer leaves them.
    /// </summary>
    public class InstallActionVerbTests : IDisposable
    {
        /// <summary>
        /// The value name used for this product under every product subkey.
        /// </summary>
        private const string Product = "IaTestProd";
        /// <summary>
        /// Goes into NavClsid and the Sync_7_ overlay value names.
        /// </summary>
        private const string WorkId = "7";
        private const string FullName = "Ia Test Cloud";
        private const string ProductKey = @"SOFTWARE\OBSAZA\OmniStore\Product";
        private const string YoStoreKey = @"SOFTWARE\OBSAZA\OmniStore\YoStore";
        private const string OverlayIds = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers";
        private const string NameSpaceKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Desktop\NameSpace";
        private const string NewStartPanel = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\HideDesktopIcons\NewStartPanel";
        private const string OverlayData = @"SOFTWARE\OBSAZA\OverlayIcon";
        /// <summary>
        /// The concatenation gives "{018D5C66-4533-4307-9B53-224DE2ED171}", the navigation-pane ID
        /// that the verbs use for WorkId 7.
        /// </summary>
        private const string NavClsid = "{018D5C66-4533-4307-9B53-224DE2ED1" + WorkId + "1}";

        private readonly string root;
        private readonly string installDir;
        private readonly List<Process> started = new List<Process>();
        /// <summary>
        /// Keys a test creates for Dispose to delete with their subtrees.
        /// </summary>
        private readonly List<string> hklmCreated = new List<string>();
        private readonly List<string> hkcuCreated = new List<string>();

        public InstallActionVerbTests()
        {
            root = Path.Combine(Path.GetTempPath(), "ia-" + Guid.NewGuid().ToString("N"));
            // The layout is root/Programs/App, so the verbs that look at the install folder's
            // siblings or two levels up stay inside root.
            installDir = Path.Combine(root, "Programs", "App");
            Directory.CreateDirectory(installDir);
            var bin = AppDomain.CurrentDomain.BaseDirectory;
            foreach (var f in new[] { "InstallAction.exe", "WeldeBex.dll", "System.Resources.Extensions.dll",
                         "System.Memory.dll", "System.Buffers.dll", "System.Numerics.Vectors.dll",
                         "System.Runtime.CompilerServices.Unsafe.dll" })
            {
                // Libraries missing from the test output are skipped instead of failing the copy.
                if (File.Exists(Path.Combine(bin, f)))
                {
                    File.Copy(Path.Combine(bin, f), Path.Combine(installDir, f));
                }
            }

            // The installer's product entry: value name = product, value = install folder.
            Hklm(ProductKey).SetValue(Product, installDir);
            // Each property of the product is a subkey holding one value under the same product
            // name.
            Hklm(ProductKey + @"\WORKID").SetValue(Product, WorkId);
            Hklm(ProductKey + @"\PFNAME").SetValue(Product, FullName);
            Hklm(ProductKey + @"\PNAME").SetValue(Product, "iatestpanel.exe");
            Hklm(ProductKey + @"\SNAME").SetValue(Product, "iatestsvc.exe");
            // Closed at once, so the entry is written out before any verb runs.
            CloseAll();
        }

        public void Dispose()
        {
            foreach (var p in started)
            {
                // Sleepers that are still alive are killed; errors are ignored because the process
                // may already be gone.
                try { if (!p.HasExited) p.Kill(); } catch (Exception) { }
            }

            // Only this product's values are removed; the shared product keys themselves stay.
            foreach (var k in new[] { ProductKey + @"\WORKID", ProductKey + @"\PFNAME", ProductKey + @"\PNAME", ProductKey + @"\SNAME", ProductKey })
            {
                using (var key = Registry.LocalMachine.OpenSubKey(k, true))
                {
                    key?.DeleteValue(Product, false);
                }
            }

            // Passing false means a key that a verb already deleted causes no error.
            foreach (var k in hklmCreated) Registry.LocalMachine.DeleteSubKeyTree(k, false);
            foreach (var k in hkcuCreated) Registry.CurrentUser.DeleteSubKeyTree(k, false);
            try { Directory.Delete(root, true); } catch (Exception) { }
        }

        private readonly List<RegistryKey> open = new List<RegistryKey>();

        private RegistryKey Hklm(string path)
        {
            var k = Registry.LocalMachine.CreateSubKey(path);
            open.Add(k);
            return k;
        }

        private RegistryKey Hkcu(string path)
        {
            var k = Registry.CurrentUser.CreateSubKey(path);
            open.Add(k);
            return k;
        }

        /// <summary>Closing writes the keys out, so the program's own process sees them.</summary>
        private void CloseAll()
        {
            foreach (var k in open) k.Close();
            open.Clear();
        }

        private int RunVerb(IDictionary<string, string> env, params string[] args)
        {
            // Pending writes made through Hklm or Hkcu must be out before the child process
            // starts.
            CloseAll();
            var si = new ProcessStartInfo("mono")
            {
                UseShellExecute = false,
                RedirectStandardError = true,
                RedirectStandardOutput = true,
                Arguments = "\"" + Path.Combine(installDir, "InstallAction.exe") + "\""
            };
            // Each argument is quoted, so names with spaces such as "Ia Dup Cloud" arrive as one
            // argument.
            foreach (var a in args) si.Arguments += " \"" + a + "\"";
            // Makes Mono resolve Windows-style paths case-insensitively and with backslashes.
            si.EnvironmentVariables["MONO_IOMAP"] = "all";
            if (env != null)
            {
                foreach (var e in env) si.EnvironmentVariables[e.Key] = e.Value;
            }

            using (var p = Process.Start(si))
            {
                // Output is drained but not used, so a full pipe cannot block the child.
                p.StandardOutput.ReadToEndAsync();
                var err = p.StandardError.ReadToEndAsync();
                // The child gets up to 60 seconds before it is killed and the test fails with a
                // timeout.
                if (!p.WaitForExit(60000))
                {
                    p.Kill();
                    throw new TimeoutException("InstallAction " + string.Join(" ", args) + " did not finish");
                }

                // A wait without a timeout also waits for the redirected streams to close.
                p.WaitForExit();
                // A nonzero exit code fails the test and shows the child's error output.
                Assert.True(p.ExitCode == 0, err.Result);
                return p.ExitCode;
            }
        }

        private Process StartSleeper(string name)
        {
            var exe = Path.Combine(root, name);
            // A copy of /bin/sleep under the given name gives a process with that name, which runs
            // for 120 seconds unless killed.
            File.Copy("/bin/sleep", exe);
            var p = Process.Start(new ProcessStartInfo(exe, "120") { UseShellExecute = false });
            started.Add(p);
            return p;
        }

        private static object Value(RegistryKey hive, string path, string name)
        {
            using (var k = hive.OpenSubKey(path))
            {
                // Returns null when either the key or the value is absent.
                return k?.GetValue(name);
            }
        }

        private static bool KeyExists(RegistryKey hive, string path)
        {
            using (var k = hive.OpenSubKey(path))
            {
                return k != null;
            }
        }

        /// <summary>Runs the body with the YoStore value removed, and puts the value back after.</summary>
        private void WithoutYoStoreValue(string name, Action body)
        {
            // May be null when the value did not exist; the finally block then deletes the value
            // instead of restoring it.
            var saved = Value(Registry.LocalMachine, YoStoreKey, name);
            try
            {
                Hklm(YoStoreKey).DeleteValue(name, false);
                body();
            }
            finally
            {
                using (var k = Registry.LocalMachine.CreateSubKey(YoStoreKey))
                {
                    if (saved == null) k.DeleteValue(name, false); else k.SetValue(name, saved);
                }
            }
        }

        [Fact]
        public void InstallGAGuid_WritesANewGuidOnceAndKeepsIt()
        {
            WithoutYoStoreValue("GAGUID", () =>
            {
                // The first run writes a GUID into the emptied value.
                RunVerb(null, "InstallGAGuid");
                var first = (string)Value(Registry.LocalMachine, YoStoreKey, "GAGUID");
                Assert.True(Guid.TryParse(first, out _), first);

                // A second run must leave the first GUID in place.
                RunVerb(null, "InstallGAGuid");
                Assert.Equal(first, Value(Registry.LocalMachine, YoStoreKey, "GAGUID"));
            });
        }

        [Fact]
        public void CheckBRIVERIAModel_StoresTheModelEncryptedWithThePcId()
        {
            // Without the vendor's native helper the model check gives Error, and without WMI
            // the PC ID is empty: the verb must still finish and store the value.
            WithoutYoStoreValue("AM", () =>
            {
                RunVerb(null, "CheckBRIVERIAModel");
                var am = (string)Value(Registry.LocalMachine, YoStoreKey, "AM");
                var form = typeof(global::InstallAction.InstallAction);
                // Creates an InstallAction instance and calls GetPC_ID through reflection, so the
                // decryption key matches the one the verb used.
                var pcId = (string)form.GetMethod("GetPC_ID").Invoke(Activator.CreateInstance(form), null);
                var rj = new WeldeBex.CRijndael();
                // The two layers are undone in reverse order: the PC ID layer first, then the
                // inner one.
                Assert.Equal("BRIVERIA_MODEL_Error", rj.StringDecrypt(rj.StringDecrypt(am, pcId), ""));
            });
        }

        [Fact]
        public void InstallKillAction_ThenUninstallClearReg_AddAndRemoveThisInstallsEntries()
        {
            // Listed for Dispose, because the verbs may leave some of these keys behind.
            hklmCreated.Add(OverlayIds + @"\BriveriaWSShellExt_1");
            hklmCreated.Add(OverlayIds + @"\IaOtherOverlay");
            hkcuCreated.Add(@"SOFTWARE\Classes\CLSID\" + NavClsid);
            hkcuCreated.Add(NameSpaceKey + @"\" + NavClsid);
            hkcuCreated.Add(OverlayData);
            // One overlay key uses the BriveriaWSShellExt_ name prefix and one uses another name;
            // only the first should go.
            Hklm(OverlayIds + @"\BriveriaWSShellExt_1").SetValue("", "{FE25455D-B4C2-4E32-97D2-92632EC1C224}");
            Hklm(OverlayIds + @"\IaOtherOverlay").SetValue("", "{00000000-0000-0000-0000-000000000001}");
            Hkcu(NewStartPanel);
            var overlay = Hkcu(OverlayData);
            // Sync_7_a belongs to this WorkId and Sync_99_b to another; only the first should
            // survive the install.
            foreach (var n in new[] { "Sync_" + WorkId + "_a", "Sync_99_b" })
            {
                overlay.SetValue(n, "1");
                overlay.CreateSubKey(n).Close();
            }

            RunVerb(null, "InstallKillAction");

            var clsid = @"SOFTWARE\Classes\CLSID\" + NavClsid;
            // The install registers a navigation-pane entry named FullName whose target is the
            // install folder.
            Assert.Equal(FullName, Value(Registry.CurrentUser, clsid, ""));
            Assert.Equal(installDir, Value(Registry.CurrentUser, clsid + @"\Instance\InitPropertyBag", "TargetFolderPath"));
            Assert.Equal(FullName, Value(Registry.CurrentUser, NameSpaceKey + @"\" + NavClsid, ""));
            // The NewStartPanel value is written as DWORD 1.
            Assert.Equal(1, Value(Registry.CurrentUser, NewStartPanel, NavClsid));
            Assert.False(KeyExists(Registry.LocalMachine, OverlayIds + @"\BriveriaWSShellExt_1"));
            Assert.True(KeyExists(Registry.LocalMachine, OverlayIds + @"\IaOtherOverlay"));
            Assert.NotNull(Value(Registry.CurrentUser, OverlayData, "Sync_" + WorkId + "_a"));
            Assert.Null(Value(Registry.CurrentUser, OverlayData, "Sync_99_b"));

            // Uninstall removes the CLSID, the namespace entry, the NewStartPanel value and this
            // install's overlay value.
            RunVerb(null, "UninstallClearReg");

            Assert.False(KeyExists(Registry.CurrentUser, clsid));
            Assert.False(KeyExists(Registry.CurrentUser, NameSpaceKey + @"\" + NavClsid));
            Assert.Null(Value(Registry.CurrentUser, NewStartPanel, NavClsid));
            Assert.Null(Value(Registry.CurrentUser, OverlayData, "Sync_" + WorkId + "_a"));
        }

        [Fact]
        public void UninstallClearNavigationPane_RemovesEveryEntryWithThatName()
        {
            var ids = new[] { "{1a7e0000-0000-0000-0000-000000000001}", "{1a7e0000-0000-0000-0000-000000000002}", "{1a7e0000-0000-0000-0000-000000000003}" };
            // The first two entries share a name, so the verb has to remove both and keep the
            // third.
            var names = new[] { "Ia Dup Cloud", "Ia Dup Cloud", "Ia Other Cloud" };
            var nsp = Hkcu(NewStartPanel);
            for (var i = 0; i < ids.Length; i++)
            {
                hkcuCreated.Add(NameSpaceKey + @"\" + ids[i]);
                hkcuCreated.Add(@"SOFTWARE\Classes\CLSID\" + ids[i]);
                Hkcu(NameSpaceKey + @"\" + ids[i]).SetValue("", names[i]);
                Hkcu(@"SOFTWARE\Classes\CLSID\" + ids[i]).SetValue("", names[i]);
                nsp.SetValue(ids[i], 1);
            }

            RunVerb(null, "UninstallClearNavigationPane", "Ia Dup Cloud");

            for (var i = 0; i < ids.Length; i++)
            {
                var kept = i == 2;
                Assert.Equal(kept, KeyExists(Registry.CurrentUser, NameSpaceKey + @"\" + ids[i]));
                Assert.Equal(kept, KeyExists(Registry.CurrentUser, @"SOFTWARE\Classes\CLSID\" + ids[i]));
                Assert.Equal(kept, Value(Registry.CurrentUser, NewStartPanel, ids[i]) != null);
            }

            // The kept entry's NewStartPanel value is a value, not a listed key, so it is removed
            // here by hand, and the handle is closed.
            Hkcu(NewStartPanel).DeleteValue(ids[2], false);
            CloseAll();
        }

        [Fact]
        public void MoveOverlayIconTop_WithoutAnOverlayKeyOfItsOwn_Ends()
        {
            hklmCreated.Add(OverlayIds + @"\IaOtherOverlay");
            Hklm(OverlayIds + @"\IaOtherOverlay").SetValue("", "x");
            using (var k = Registry.LocalMachine.OpenSubKey(OverlayIds, true))
            {
                // Precondition: no overlay key with the BriveriaWSShellExt_ prefix exists for the
                // verb to move.
                foreach (var n in k.GetSubKeyNames())
                {
                    Assert.DoesNotContain("briveriawsshellext_", n.ToLowerInvariant());
                }
            }

            // RunVerb fails the test unless the verb exits with 0 within the timeout.
            RunVerb(null, "MoveOverlayIconTop");

            // The other overlay key keeps its value.
            Assert.Equal("x", Value(Registry.LocalMachine, OverlayIds + @"\IaOtherOverlay", ""));
        }

        [Fact]
        public void RemoveParentFolderBrother_DeletesEverySiblingOfTheInstallFolder()
        {
            var programs = Path.GetDirectoryName(installDir);
            Directory.CreateDirectory(Path.Combine(programs, "Old1", "sub"));
            File.WriteAllText(Path.Combine(programs, "Old1", "sub", "f.txt"), "x");
            Directory.CreateDirectory(Path.Combine(programs, "Old2"));

            RunVerb(null, "RemoveParentFolderBrother");

            // Old1 goes even with contents, and only the install folder remains.
            Assert.Equal(new[] { installDir }, Directory.GetDirectories(programs));
            Assert.True(File.Exists(Path.Combine(installDir, "InstallAction.exe")));
        }

        [Fact]
        public void RemoveOldVersionFolder_DeletesOnlyTheOldProductFoldersTwoLevelsUp()
        {
            // These folders sit in root, two levels above the install folder.
            Directory.CreateDirectory(Path.Combine(root, "BRIVERIA WebStorage", "bin"));
            Directory.CreateDirectory(Path.Combine(root, "WebStorage Sync Agent"));
            Directory.CreateDirectory(Path.Combine(root, "Unrelated"));

            RunVerb(null, "RemoveOldVersionFolder");

            Assert.False(Directory.Exists(Path.Combine(root, "BRIVERIA WebStorage")));
            Assert.False(Directory.Exists(Path.Combine(root, "WebStorage Sync Agent")));
            Assert.True(Directory.Exists(Path.Combine(root, "Unrelated")));
            Assert.True(Directory.Exists(installDir));
        }

        [Fact]
        public void KillAllOldProcess_KillsTheProgramsNamedByTheExeFilesInTheFolder()
        {
            var old = Path.Combine(root, "oldversion", "bin");
            Directory.CreateDirectory(old);
            // An empty file named iasleeper.exe; it lies one folder below the path the verb
            // receives, so the verb's search has to reach subfolders.
            File.WriteAllText(Path.Combine(old, "iasleeper.exe"), "");
            // The running process whose name matches that file.
            var p = StartSleeper("iasleeper");

            RunVerb(null, "KillAllOldProcess", Path.Combine(root, "oldversion"));

            Assert.True(p.WaitForExit(10000));
        }

        [Fact]
        public void UninstallKillAction_StopsTheClientAndRemovesItsPanelFolderAndShortcuts()
        {
            // Links sits beside the Documents folder; Mono gives HOME as the Documents folder.
            var documents = Path.Combine(root, "user", "Documents");
            // Links is made beside Documents, which HOME points to below.
            var links = Path.Combine(root, "user", "Links");
            var appData = Path.Combine(root, "appdata");
            Directory.CreateDirectory(documents);
            Directory.CreateDirectory(links);
            Directory.CreateDirectory(Path.Combine(appData, FullName, "panel"));
            File.WriteAllText(Path.Combine(appData, FullName, "panel", "cache.dat"), "x");
            // The verb should delete three of these shortcuts and keep only Keep.lnk.
            foreach (var n in new[] { FullName, "MySyncFolder", "Project Space", "Keep" })
            {
                File.WriteAllText(Path.Combine(links, n + ".lnk"), "");
            }

            // The verb is expected to stop this process, named cyleza.
            var client = StartSleeper("cyleza");

            // HOME and XDG_CONFIG_HOME move the Documents and application-data folders under root
            // for this run.
            RunVerb(new Dictionary<string, string> { { "HOME", documents }, { "XDG_CONFIG_HOME", appData } },
                "UninstallKillAction");

            Assert.True(client.WaitForExit(10000));
            Assert.False(Directory.Exists(Path.Combine(appData, FullName, "panel")));
            // Only the panel subfolder is deleted; its parent folder stays.
            Assert.True(Directory.Exists(Path.Combine(appData, FullName)));
            Assert.Equal(new[] { Path.Combine(links, "Keep.lnk") }, Directory.GetFiles(links));
        }
    }
}
