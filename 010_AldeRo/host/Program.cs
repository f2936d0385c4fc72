using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using AldeRo.Preferences;
using AldeRo.Preferences.User;
using RalvoRio;
using RalvoRio.Yostore;
using WeldeBex;

namespace TorviNia
{
    /// <summary>
    /// The background sync/backup program. It signs in with the stored credentials, hands the
    /// session to BulkProcess, then syncs from the server and scans the sync and backup folders on
    /// their intervals, and passes the sync folder's file events on to the engine. It runs until
    /// the client kills it or the engine exits on a rejected session.
    /// </summary>
    static class Program
    {
        private const int SignInRetrySeconds = 30;
        private const int DefaultSyncScanSeconds = 60;

        private static BulkProcess bp;

        [STAThread]
        static void Main()
        {
            // The client gives PF its startup path as its work folder; the engine runs from the same folder.
            PublicFunction pf = PublicFunction.GetPF("0", Application.StartupPath);
            LogHandler logger = new LogHandler(pf.ProductFullName);
            OverBulkProcessData obpd = new OverBulkProcessData();
            ServerURL surl = new ServerURL();
            BaseReg.PCID2 = pf.GetPC_ID2();

            AAA aaa = AAA.getInstance();
            while (aaa.requestToken() != "0")
            {
                logger.debugLog("ERROR", "TorviNia sign-in failed, status " + aaa.status);
                if (aaa.status == "2")
                {
                    return;
                }
                Thread.Sleep(SignInRetrySeconds * 1000);
            }

            bp = new BulkProcess(ref obpd, ref surl, ref pf, ref logger);
            surl.ServiceGatewayURL = Yostore.serviceGatewayURL;
            surl.ininfoRelayURL.Add(aaa.infoRelayURL);
            surl.inwebRelayURL.Add(aaa.webRelayURL);
            bp.servicePortalURL = Yostore.servicePortalURL;
            bp.serviceGatewayURL = Yostore.serviceGatewayURL;
            bp.userID = Yostore.CurrentUser;
            bp.userPassword = Yostore.password;
            bp.userLanguage = aaa.userLanguage;
            bp.tokenString = aaa.tokenString;
            bp.etagString = aaa.etagString;
            bp.packageDisplay = aaa.packageDisplay;
            bp.maxfilesize = aaa.maxfilesize;
            bp.stringProgKey = aaa.stringProgKey;
            BackupSetting.tokenString = aaa.tokenString;
            bp.getAccountInfo();

            // The client stores only MySyncFolderPath (MainSyncFolder is its older name for it).
            bp.mainSyncFolder = BackupSetting.MainSyncFolder ?? BackupSetting.MySyncFolderPath ?? "";
            bp.mainSyncFolderPath = BackupSetting.MySyncFolderPath ?? "";
            bp.ComputerSeq = BackupSetting.ComputerSeq ?? "";
            bp.BackupFolderName = BackupSetting.BackupFolderName ?? BackupSetting.ComputerNickname ?? Environment.MachineName;
            bp.PCFolderID = BackupSetting.PCFolderID ?? "";
            LookUpPCFolderWhileUnknown();
            bp.lostFileList = new List<string>();
            LoadSpecialFolders();
            LoadBackupRules();

            int seconds;
            if (!int.TryParse(BackupSetting.SyncScanInterval, out seconds) || seconds <= 0)
            {
                seconds = DefaultSyncScanSeconds;
            }
            System.Threading.Timer syncTimer = new System.Threading.Timer(SyncTick, null, 0, seconds * 1000);
            List<FileSystemWatcher> watchers = new List<FileSystemWatcher> { WatchSyncFolder(bp.mainSyncFolderPath) };
            for (int i = 0; i < bp.specialFolderListCount; i++)
            {
                Directory.CreateDirectory(bp.specialFolderLocalPathList[i]);
                watchers.Add(WatchSyncFolder(bp.specialFolderLocalPathList[i]));
            }
            Application.Run();
            GC.KeepAlive(syncTimer);
            GC.KeepAlive(watchers);
        }

        /// <summary>
        /// The backup rules: the client keeps them as value names under the user's BackupRule key,
        /// "0" for a backed-up folder or file and "1" for a synced one. The engine finds or creates
        /// the server folder of each backed-up path under the PC's backup folder. The engine
        /// uploads only paths under a rule, and the client stores none for its sync folder or the
        /// special folders, so their "1" rules are written when missing.
        /// </summary>
        private static void LoadBackupRules()
        {
            RegistryKey rules = Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore\" + bp.userID + @"\BackupRule");
            foreach (string synced in new[] { bp.mainSyncFolderPath }.Concat(bp.specialFolderLocalPathList.Take(bp.specialFolderListCount)))
            {
                if (synced != "" && rules.GetValue(synced) == null)
                {
                    rules.SetValue(synced, "1");
                }
            }
            foreach (string path in rules.GetValueNames())
            {
                if ((string)rules.GetValue(path) == "0" && bp.backupFolderListCount < bp.backupFolderLocalPathList.Length)
                {
                    bp.backupFolderLocalPathList[bp.backupFolderListCount] = path;
                    bp.backupFolderDisplayList[bp.backupFolderListCount] = Path.GetFileName(path);
                    bp.backupFolderIDList[bp.backupFolderListCount] = "";
                    bp.backupFolderListCount++;
                }
            }
        }

        /// <summary>
        /// The special folders the engine syncs beside the sync folder, from what the client
        /// stores under BackupSetting: the team folder (MyTeamFolderID), each collaboration rule
        /// (owner;entry id;is folder;raw name;password access;non-member privilege;privilege;root
        /// folder id;bulletin;mark id;local folder name) and each project space marked to sync
        /// (UnSyncBusinessRule "0"), with its size limit and its "+>ext" / "->ext" lists. Each goes
        /// under its local folder, which the engine takes from the client's path or its default.
        /// </summary>
        private static void LoadSpecialFolders()
        {
            string settings = @"Software\OBSAZA\OmniStore\YoStore\" + bp.userID + @"\BackupSetting";
            string teamFolderID = (string)Registry.CurrentUser.CreateSubKey(settings).GetValue("MyTeamFolderID", "");
            if (teamFolderID != "")
            {
                string teamPath = LocalFolder(bp.mainLocalTeamFolderPath());
                AddSpecialFolder(teamFolderID, Path.GetFileName(teamPath), bp.userID, teamPath, "FF", 0, "");
            }
            RegistryKey collaboration = Registry.CurrentUser.CreateSubKey(settings + @"\SyncRule\CollaborationRule");
            foreach (string name in collaboration.GetValueNames())
            {
                string[] rule = ((string)collaboration.GetValue(name)).Split(';');
                if (rule.Length > 10)
                {
                    AddSpecialFolder(rule[1], rule[10], rule[0], Path.Combine(LocalFolder(bp.mainLocalCollaborationPath()), rule[10]), rule[6], 0, "");
                }
            }
            bp.Business_BusinessFolderPath = LocalFolder(bp.mainLocalBusinessFolderPath()) + Path.DirectorySeparatorChar;
            RegistryKey spaces = Registry.CurrentUser.CreateSubKey(settings + @"\Business\Rule");
            foreach (string name in spaces.GetSubKeyNames())
            {
                RegistryKey space = spaces.OpenSubKey(name);
                if ((string)space.GetValue("UnSyncBusinessRule", "") == "0")
                {
                    long sizeLimit;
                    long.TryParse((string)space.GetValue("FileSizeLimit", "0"), out sizeLimit);
                    // The engine takes the first rule's sign as the default: the allowed list goes first.
                    string ext = ((string)space.GetValue("ExtPositive", "") + ":" + (string)space.GetValue("ExtNegative", "")).Trim(':');
                    string spaceName = (string)space.GetValue("EntryNameOrAlias", name);
                    AddSpecialFolder((string)space.GetValue("EntryID", ""), spaceName, (string)space.GetValue("UserID", bp.userID),
                        bp.Business_BusinessFolderPath + spaceName, (string)space.GetValue("Privilege", "FF"), sizeLimit, ext);
                }
            }
        }

        /// <summary>A folder the engine gives with '\' separators and a trailing one, in this system's form, as the sync folder is given.</summary>
        private static string LocalFolder(string enginePath)
        {
            return enginePath.TrimEnd('\\').Replace('\\', Path.DirectorySeparatorChar);
        }

        private static void AddSpecialFolder(string id, string display, string owner, string localPath, string privilege, long sizeLimit, string ext)
        {
            int i = bp.specialFolderListCount;
            if (i < bp.specialFolderIDList.Length)
            {
                bp.specialFolderIDList[i] = id;
                bp.specialFolderDisplayList[i] = display;
                bp.specialFolderUserIDList[i] = owner;
                bp.specialFolderLocalPathList[i] = localPath;
                bp.specialFolderPrivilegeList[i] = privilege;
                bp.specialFolderFileSizeLimitList[i] = sizeLimit;
                bp.specialFolderExtList[i] = ext;
                bp.specialFolderUnSyncList[i] = "";
                bp.specialFolderListCount++;
            }
        }

        /// <summary>
        /// The engine keeps its mirror only once it knows this PC's folder on the server, so it is
        /// looked up while unknown: empty, or the marker a failed lookup gives.
        /// </summary>
        private static void LookUpPCFolderWhileUnknown()
        {
            if (bp.PCFolderID == "" || bp.PCFolderID == "system.notfund" || bp.PCFolderID == "NETWORK_ERROR")
            {
                bp.PCFolderID = bp.getCurrentFolderID(bp.BackupFolderName, "-3", true, bp.userID);
            }
        }

        private static int ticking;

        /// <summary>One pass: sync from the server, then scan the sync folders and the backup rules.</summary>
        private static void SyncTick(object state)
        {
            if (Interlocked.Exchange(ref ticking, 1) == 1)
            {
                return;
            }
            try
            {
                bp.syncFromServer(false);
                bp.scanSyncFolders(false);
                if (bp.backupFolderListCount > 0)
                {
                    LookUpPCFolderWhileUnknown();
                    bp.scanBackupRuleExist();
                    bp.scanBackupFolders();
                }
            }
            finally
            {
                Interlocked.Exchange(ref ticking, 0);
            }
        }

        /// <summary>
        /// Hands deletions, renames and moves in the sync folder or a special folder to the engine,
        /// which a folder scan cannot see; new and changed files are found by the scan.
        /// </summary>
        private static FileSystemWatcher WatchSyncFolder(string path)
        {
            if (string.IsNullOrEmpty(path) || !Directory.Exists(path))
            {
                return null;
            }
            FileSystemWatcher watcher = new FileSystemWatcher(path);
            watcher.IncludeSubdirectories = true;
            watcher.Deleted += (s, e) => { lock (bp) { bp.deleteProcess(EnginePath(path, e.FullPath), false); } };
            watcher.Renamed += (s, e) =>
            {
                lock (bp)
                {
                    // A rename stays in its folder; a move into another folder goes to the engine's moveProcess.
                    if (Path.GetDirectoryName(e.FullPath) == Path.GetDirectoryName(e.OldFullPath))
                    {
                        bp.renameProcess(EnginePath(path, e.FullPath), EnginePath(path, e.OldFullPath), false);
                    }
                    else
                    {
                        bp.moveProcess(EnginePath(path, e.OldFullPath), EnginePath(path, e.FullPath));
                    }
                }
            };
            watcher.EnableRaisingEvents = true;
            return watcher;
        }

        /// <summary>
        /// A path below the sync folder in the form the engine's own folder scan gives it: the
        /// engine lists a folder as its path plus "\\", which puts "\\/" before each name here.
        /// </summary>
        private static string EnginePath(string root, string fullPath)
        {
            return root + fullPath.Substring(root.Length).Replace("/", "\\/");
        }
    }
}
