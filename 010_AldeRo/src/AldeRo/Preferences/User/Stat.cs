using System;

namespace AldeRo.Preferences.User
{
    /// <summary>
    /// Scan state and progress counters stored under the user's Stat subkey.
    /// </summary>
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
                return getval("NoBackupCountDown");
            }
            set
            {
                setval("NoBackupCountDown", value);
            }
        }

        /// <summary>
        /// Backup 掃描檔案狀態控制，純量集合內定義定期掃描或立即掃描的型態
        /// </summary>
        public static string BackupScanStatus
        {
            get
            {
                return getval("BackupScanStatus");
            }
            set
            {
                setval("BackupScanStatus", value);
            }
        }

        /// <summary>
        /// Sync 掃描檔案狀態控制，純量集合內定義定期掃描或立即掃描的型態
        /// </summary>
        public static string SyncScanStatus
        {
            get
            {
                return getval("SyncScanStatus");
            }
            set
            {
                setval("SyncScanStatus", value);
            }
        }

        /// <summary>
        /// Backup 偵測事件狀態控制
        /// </summary>
        public static string BackupEventStatus
        {
            get
            {
                return getval("BackupEventStatus");
            }
            set
            {
                setval("BackupEventStatus", value);
            }
        }

        /// <summary>
        /// Sync 偵測事件狀態控制
        /// </summary>
        public static string SyncEventStatus
        {
            get
            {
                return getval("SyncEventStatus");
            }
            set
            {
                setval("SyncEventStatus", value);
            }
        }

        /// <summary>
        /// 純量集合記錄已同步檔案數
        /// </summary>
        public static string ProcessedFiles
        {
            get
            {
                return getval("ProcessedFiles");
            }
            set
            {
                setval("ProcessedFiles", value);
            }
        }

        /// <summary>
        /// 純量集合記錄同步中檔案總數
        /// </summary>
        public static string TotalFiles
        {
            get
            {
                return getval("TotalFiles");
            }
            set
            {
                setval("TotalFiles", value);
            }
        }
    }
}
