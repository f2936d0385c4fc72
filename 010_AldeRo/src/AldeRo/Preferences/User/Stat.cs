/*
 * Keeps the current user's scan status and progress counters as string values under the user's
 * Stat subkey. Every property reads and writes straight through getval and setval with no cache,
 * so the next read sees the latest write. With no CurrentUser, reads give null and writes are
 * dropped. The countdown and the file counts are stored as text and are neither parsed nor
 * range-checked here.
 */
using System;

namespace AldeRo.Preferences.User
{
    public class Stat : BaseReg
    {
        protected static string _RegStr
        {
            get
            {
                if (!String.IsNullOrEmpty(Yostore.CurrentUser))
                {
                    return @"Software\ECAREME\OmniStore\YoStore\" + Yostore.CurrentUser + @"\Stat";
                }
                return null;
            }
        }

        /// <summary>
        /// 純量集合內的備份倒數，單位為秒
        /// </summary>
        public static string NoBackupCountDown
        {
            get
            {
                // A missing value reads as null, not "0", so callers must supply their own
                // starting value.
                return getval(_RegStr, "NoBackupCountDown");
            }
            set
            {
                setval(_RegStr, "NoBackupCountDown", value);
            }
        }

        /// <summary>
        /// Backup 掃描檔案狀態控制，純量集合內定義定期掃描或立即掃描的型態
        /// </summary>
        public static string BackupScanStatus
        {
            get
            {
                return getval(_RegStr, "BackupScanStatus");
            }
            set
            {
                setval(_RegStr, "BackupScanStatus", value);
            }
        }

        /// <summary>
        /// Sync 掃描檔案狀態控制，純量集合內定義定期掃描或立即掃描的型態
        /// </summary>
        public static string SyncScanStatus
        {
            get
            {
                return getval(_RegStr, "SyncScanStatus");
            }
            set
            {
                setval(_RegStr, "SyncScanStatus", value);
            }
        }

        /// <summary>
        /// Backup 偵測事件狀態控制
        /// </summary>
        public static string BackupEventStatus
        {
            get
            {
                return getval(_RegStr, "BackupEventStatus");
            }
            set
            {
                setval(_RegStr, "BackupEventStatus", value);
            }
        }

        /// <summary>
        /// Sync 偵測事件狀態控制
        /// </summary>
        public static string SyncEventStatus
        {
            get
            {
                return getval(_RegStr, "SyncEventStatus");
            }
            set
            {
                setval(_RegStr, "SyncEventStatus", value);
            }
        }

        /// <summary>
        /// 純量集合記錄已同步檔案數
        /// </summary>
        public static string ProcessedFiles
        {
            get
            {
                // ProcessedFiles and TotalFiles are separate values with no check between them, so
                // nothing here keeps ProcessedFiles at or below TotalFiles. Showing progress such
                // as 30 of 120 takes both setters.
                return getval(_RegStr, "ProcessedFiles");
            }
            set
            {
                setval(_RegStr, "ProcessedFiles", value);
            }
        }

        /// <summary>
        /// 純量集合記錄同步中檔案總數
        /// </summary>
        public static string TotalFiles
        {
            get
            {
                return getval(_RegStr, "TotalFiles");
            }
            set
            {
                setval(_RegStr, "TotalFiles", value);
            }
        }
    }
}
