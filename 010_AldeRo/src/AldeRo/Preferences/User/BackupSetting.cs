using Obsaza.Utility;
using System;
using System.Linq;

namespace AldeRo.Preferences.User
{
    /// <summary>
    /// Backup and sync options stored under the user's BackupSetting subkey.
    /// </summary>
    public class BackupSetting : BaseReg
    {
        private static string _MySyncFolderPath;
        private static string _ComputerNickname;
        private static string _tokenString;

        /// <summary>
        /// Null while no user is set.
        /// </summary>
        protected static string _RegStr
        {
            get
            {
                if (!String.IsNullOrEmpty(Yostore.CurrentUser))
                {
                    return @"Software\ECAREME\OmniStore\YoStore\" + Yostore.CurrentUser + @"\BackupSetting";
                }
                return null;
            }
        }

        /// <summary>
        /// AWS Setting 用
        /// 啟用 AWS
        /// </summary>
        public static String AWSEnable
        {
            get
            {
                return getval("AWSEnable");
            }
            set
            {
                setval("AWSEnable", value);
            }
        }

        /// <summary>
        /// AWS Setting 用
        /// 啟用 Backup
        /// </summary>
        public static String BackupEnable
        {
            get
            {
                return getval("BackupEnable");
            }
            set
            {
                setval("BackupEnable", value);
            }
        }

        /// <summary>
        /// AWS Setting 用
        /// 啟用 Backup 圖示
        /// </summary>
        public static String HideBackupOverlayIcon
        {
            get
            {
                return getval("HideBackupOverlayIcon");
            }
            set
            {
                setval("HideBackupOverlayIcon", value);
            }
        }

        /// <summary>
        /// AWS Setting 用
        /// 啟用 Sync 圖示
        /// </summary>
        public static String HideSyncOverlayIcon
        {
            get
            {
                return getval("HideSyncOverlayIcon");
            }
            set
            {
                setval("HideSyncOverlayIcon", value);
            }
        }

        
        /// <summary>
        /// AWS Setting 用
        /// 啟用小板圖示
        /// </summary>
        public static String DisableSystemTrayIcon
        {
            get
            {
                return getval("DisableSystemTrayIcon");
            }
            set
            {
                setval("DisableSystemTrayIcon", value);
            }
        }
        /// <summary>
        /// Stored and returned as a plain string with no checks.
        /// </summary>
        public static String PCFolderID
        {
            get
            {
                return getval("PCFolderID");
            }
            set
            {
                setval("PCFolderID", value);
            }
        }
        /// <summary>
        /// AWS Setting 用 
        /// </summary>
        public static String MainSyncFolder
        {
            get
            {
                return getval("MainSyncFolder");
            }
            set
            {
                setval("MainSyncFolder", value);
            }
        }

        // 訪客用，是否備份 > 500 個
        public static String PCOverLimit
        {
            get
            {
                return getval("PCOverLimit");
            }
            set
            {
                setval("PCOverLimit", value);
            }
        }
        // CreateMySyncFolderShortcut
        public static String CreateMySyncFolderShortcut
        {
            get
            {
                return getval("CreateMySyncFolderShortcut");
            }
            set
            {
                setval("CreateMySyncFolderShortcut", value);
            }
        }
        /// <summary>
        /// 備份排程時間設定
        /// </summary>
        public static String BackupDay
        {
            get
            {
                return getval("BackupDay");
            }
            set
            {
                setval("BackupDay", value);
            }
        }
        /// <summary>
        /// Stored as plain text; no format is checked when it is written.
        /// </summary>
        public static String BackupStartTime
        {
            get
            {
                return getval("BackupStartTime");
            }
            set
            {
                setval("BackupStartTime", value);
            }
        }
        /// <summary>
        /// 備份排程時間設定
        /// </summary>
        public static String BackupStopTime
        {
            get
            {
                return getval("BackupStopTime");
            }
            set
            {
                setval("BackupStopTime", value);
            }
        }
        /// <summary>
        /// Stored as plain text; no format is checked when it is written.
        /// </summary>
        public static String GetStat
        {
            get
            {
                return getval("GetStat");
            }
            set
            {
                setval("GetStat", value);
            }
        }
        /// <summary>
        /// Stored as plain text; no format is checked when it is written.
        /// </summary>
        public static String TrayOK
        {
            get
            {
                return getval("TrayOK");
            }
            set
            {
                setval("TrayOK", value);
            }
        }
        /// <summary>
        /// tracing the downloads area since v3.0.9.x 
        /// </summary>
        public static String LastDownloadFile
        {
            get
            {
                return getval("LastDownloadFile");
            }
            set
            {
                setval("LastDownloadFile", value);
            }
        }
        /// <summary>
        /// mark for download sql dump table success or not, in log-off. v3.0.8.x canary system only.
        /// </summary>
        public static String DBNeedReload
        {
            get
            {
                return getval("DBNeedReload");
            }
            set
            {
                setval("DBNeedReload", value);
            }
        }
        /// <summary>
        /// cache the quota token from domain ws.
        /// </summary>
        public static String Token
        {
            get
            {
                return getval("Token");
            }
            set
            {
                setval("Token", value);
            }
        }
        /// <summary>
        /// Stored as plain text; no format is checked when it is written.
        /// </summary>
        public static String HasBackupNowItem
        {
            get
            {
                return getval("HasBackupNowItem");
            }
            set
            {
                setval("HasBackupNowItem", value);
            }
        }
        /// <summary>
        /// control for the demo site.
        /// </summary>
        public static String DisableSync
        {
            get
            {
                return getval("DisableSync");
            }
            set
            {
                setval("DisableSync", value);
            }
        }

        /// <summary>
        /// control for the demo site.
        /// </summary>
        public static String DisableSyncAutomation
        {
            get
            {
                return getval("DisableSyncAutomation");
            }
            set
            {
                setval("DisableSyncAutomation", value);
            }
        }
        /// <summary>
        /// control for the demo site.
        /// </summary>
        public static String DisableBackupAutomation
        {
            get
            {
                return getval("DisableBackupAutomation");
            }
            set
            {
                setval("DisableBackupAutomation", value);
            }
        }
        /// <summary>
        /// customer value for decide how long to trigger MySyncFolder directory scan. unit: second
        /// </summary>
        public static String SyncScanInterval
        {
            get
            {
                return getval("SyncScanInterval");
            }
            set
            {
                setval("SyncScanInterval", value);
            }
        }
        /// <summary>
        /// mark for win7 login
        /// </summary>
        public static String NoNeedWin7ShortCut
        {
            get
            {
                return getval("NoNeedWin7ShortCut");
            }
            set
            {
                setval("NoNeedWin7ShortCut", value);
            }
        }
        /// <summary>
        /// mark for computer mapping
        /// </summary>
        public static String ComputerSeq
        {
            get
            {
                return getval("ComputerSeq");
            }
            set
            {
                setval("ComputerSeq", value);
            }
        }
        /// <summary>
        /// mark for computer mapping
        /// </summary>
        public static String BackupFolderName
        {
            get
            {
                return getval("BackupFolderName");
            }
            set
            {
                setval("BackupFolderName", value);
            }
        }
        /// <summary>
        /// mark for mysyncfolder mapping popup
        /// </summary>
        public static String HideMySyncFolderPopUP
        {
            get
            {
                return getval("HideMySyncFolderPopUP");
            }
            set
            {
                setval("HideMySyncFolderPopUP", value);
            }
        }
        /// <summary>
        /// mark for mysyncfolder mapping popup
        /// </summary>
        public static String ShowBackupPopUP_NoBackupInterval
        {
            get
            {
                return getval("ShowBackupPopUP_NoBackupInterval");
            }
            set
            {
                setval("ShowBackupPopUP_NoBackupInterval", value);
            }
        }
        /// <summary>
        /// mark for mysyncfolder mapping popup
        /// </summary>
        public static String HideBackupPopUP_NoBackup
        {
            get
            {
                return getval("HideBackupPopUP_NoBackup");
            }
            set
            {
                setval("HideBackupPopUP_NoBackup", value);
            }
        }
        /// <summary>
        /// mark for mysyncfolder mapping popup
        /// </summary>
        public static String NeedBackup
        {
            get
            {
                return getval("NeedBackup");
            }
            set
            {
                setval("NeedBackup", value);
            }
        }
        /// <summary>
        /// mark for mysyncfolder mapping popup
        /// </summary>
        public static String HideBackupPopUP_Schedule
        {
            get
            {
                return getval("HideBackupPopUP_Schedule");
            }
            set
            {
                setval("HideBackupPopUP_Schedule", value);
            }
        }

        /// <summary>
        /// ensure there is no tailing backslash
        /// </summary>
        public static string MySyncFolderPath
        {
            // Example: "D:\Sync\" is returned as "D:\Sync". Only one trailing backslash is
            // removed, and the value is cached after the first non-empty read.
            get
            {
                if (String.IsNullOrEmpty(_MySyncFolderPath))
                {
                    _MySyncFolderPath = getval("MySyncFolderPath");
                    if (_MySyncFolderPath != null && _MySyncFolderPath.EndsWith(@"\"))
                    {
                        _MySyncFolderPath = _MySyncFolderPath.Substring(0, _MySyncFolderPath.Length - 1);
                    }
                }
                return _MySyncFolderPath;
            }
        }

        /// <summary>
        /// Uses the machine name when no nickname is stored. The setter writes the registry but
        /// does not update the cache, so a nickname already read stays in use until restart.
        /// </summary>
        public static string ComputerNickname
        {
            get
            {
                if (String.IsNullOrEmpty(_ComputerNickname))
                {
                    _ComputerNickname = getval("ComputerNickname");
                }
                if (String.IsNullOrEmpty(_ComputerNickname))
                {
                    _ComputerNickname = Environment.MachineName;
                }
                return _ComputerNickname;
            }
            set
            {
                setval("ComputerNickname", value);
            }
        }

        public static string tokenString
        {
            // Decrypts Token once and caches it. A null or empty Token is passed to StringDecrypt
            // as is.
            get
            {
                if (string.IsNullOrEmpty(_tokenString))
                {
                    SimpleEncrypt se = new SimpleEncrypt();
                    _tokenString = se.StringDecrypt(Token);
                }
                return _tokenString;
            }
            set
            {
                _tokenString = value;
                // Clearing the token stores "" instead of deleting the value.
                if (string.IsNullOrEmpty(value))
                {
                    Token = "";
                }
                else
                {
                    SimpleEncrypt se = new SimpleEncrypt();
                    Token = se.StringEncrypt(value);
                }
            }
        }
    }
}
