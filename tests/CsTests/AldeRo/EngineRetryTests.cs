/*
 * Checks that the engine can go on after failures and edge timings. A failed change-sequence
 * request must still end the scan status and the in-process flag. A backup window that opened
 * yesterday and runs past midnight must still allow an upload. A failed backup-folder lookup must
 * be retried on the next scan. A failed upload finish must count as no upload. WithBackupFolder
 * sets up the rule folder for two of these tests and restores Backup_Enable afterwards.
 */
using System;
using System.IO;
using Microsoft.Win32;
using WeldeBex;
using Xunit;

namespace CsTests.AldeRo
{
    /// <summary>A failed request or an early-morning window leaves the engine able to go on.</summary>
    public partial class EngineTests
    {
        [Fact]
        public void FailedChangeSequenceRequestEndsTheScanStatus()
        {
            // Forced answers this path with a fixed reply, and status 999 makes the request fail.
            server.Forced["/folder/getallchangeseq/"] = "<getallchangeseq><status>999</status></getallchangeseq>";

            bp.syncFromServer(false);

            // "0" under Stat shows the scan status was reset even though the pass failed.
            Assert.Equal("0", Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore\" + user + @"\Stat").GetValue("SyncScanStatus"));
            // The in-process flag is cleared, so a later pull is free to start.
            Assert.False(bp.syncFromServerinProcess);
        }

        /// <summary>Backs up a folder "docs" with Backup_Enable on, then puts it back.</summary>
        private void WithBackupFolder(Action<string> backUp)
        {
            PublicFunction pf = PublicFunction.GetPF("0", Path.GetDirectoryName(syncPath));
            bool previous = pf.Backup_Enable;
            string docs = Path.Combine(Path.GetDirectoryName(syncPath), "docs");
            Directory.CreateDirectory(docs);
            File.WriteAllText(Path.Combine(docs, "r.txt"), "backed up");
            // Rule value "0" marks docs for backup, unlike the sync folder's "1".
            Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore\" + user + @"\BackupRule").SetValue(docs, "0");
            try
            {
                pf.Backup_Enable = true;
                // The body runs while the flag is on; finally puts the old value back even when an
                // assert throws.
                backUp(docs);
            }
            finally
            {
                pf.Backup_Enable = previous;
            }
        }

        /// <summary>A 23:59 to 23:58 window opened yesterday is open now (but in its last minute).</summary>
        [Fact]
        public void BackupWindowAcrossMidnightCountsForTheDayItOpened()
        {
            WithBackupFolder(docs =>
            {
                // DayOfWeek gives Sunday as 0, so it is moved to 7, making Monday 1 through Sunday
                // 7.
                int today = (int)DateTime.Now.DayOfWeek;
                if (today == 0) today = 7;
                RegistryKey setting = Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore\" + user + @"\BackupSetting");
                setting.SetValue("DisableBackupAutomation", "1");
                // Yesterday's number; Monday (1) wraps to Sunday (7), and Thursday (4) gives 3.
                setting.SetValue("BackupDay", (today == 1 ? 7 : today - 1).ToString());
                // The start time is later than the stop time, so the window runs from 23:59 on
                // BackupDay to 23:58 the next day.
                setting.SetValue("BackupStartTime", "23:59");
                setting.SetValue("BackupStopTime", "23:58");

                // Status 0 means the upload went ahead inside that window.
                Assert.Equal(0, bp.uploadFile(docs + "\\r.txt", CloudListener.SyncRootId, true, false, true, false).Status);
            });
        }

        [Fact]
        public void BackupFolderLookupFailingOnceIsRetried()
        {
            WithBackupFolder(docs =>
            {
                // Sets up one backup folder the way the host would, with an empty ID, so the
                // engine has to look the folder up on the server.
                bp.PCFolderID = CloudListener.SyncRootId;
                bp.backupFolderLocalPathList[0] = docs;
                bp.backupFolderDisplayList[0] = "docs";
                bp.backupFolderIDList[0] = "";
                bp.backupFolderListCount = 1;
                // The first scan's lookup gets status 999 and fails.
                server.Forced["/find/propfind/"] = "<propfind><status>999</status></propfind>";
                bp.scanBackupFolders();
                // With the forced reply removed, the second scan gets normal answers.
                server.Forced.Remove("/find/propfind/");

                // This passes only if the failed lookup left the folder to be looked up again.
                bp.scanBackupFolders();

                bool found = false;
                // The parent folder's ID is unknown here, so every entry is searched by name under
                // a lock on the dictionary.
                lock (server.Entries) foreach (CloudListener.Entry e in server.Entries.Values) if (e.Name == "r.txt") found = true;
                Assert.True(found);
            });
        }

        /// <summary>A finish that fails after the data went up is no upload: the transaction is kept for a later resume.</summary>
        [Fact]
        public void FailedFinishIsNoUpload()
        {
            string file = syncPath + "\\f.txt";
            File.WriteAllText(file, "finish fails");
            // Failing makes only the finish request fail; the init and data requests still
            // succeed.
            server.Failing.Add("/webrelay/finishbinaryupload/");

            Assert.Equal(-999, bp.uploadFile(file, CloudListener.SyncRootId, false, false, true, false).Status);
            // Exactly one transaction subkey remains under the key that UserKey gives.
            Assert.Single(UserKey(@"\UploadTransaction").GetSubKeyNames());
        }
    }
}
