/*
 * Exposes the current user's backup and sync settings as static string properties, each backed by
 * a value of the same name under that user's BackupSetting subkey. Most properties read and write
 * straight through getval and setval. Each access therefore opens the key again and returns null
 * when no CurrentUser is set or the value is missing, and setters do nothing without a user.
 * MySyncFolderPath, ComputerNickname and tokenString keep a static cached copy instead, which
 * lasts for the process even when CurrentUser changes. Values are stored as given; turning them
 * into flags, numbers or times is left to callers.
 */
using Obsaza.Utility;
using System;
using System.Linq;

namespace AldeRo.Preferences.User
{
    public class BackupSetting : BaseReg
    {
        private static string _MySyncFolderPath;
        private static string _ComputerNickname;
        private static string _tokenString;

        /// <summary>
        /// Rebuilt from Yostore.CurrentUser on every access, so every getter and setter follows a
        /// change of user at once. BaseReg's own GetValue and SetValue use BaseReg's private
        /// _RegStr, not this property, so only getval and setval calls that pass this path reach
        /// the BackupSetting subkey.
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
                return getval(_RegStr, "AWSEnable");
            }
            set
            {
                // A non-null value is written as a string; when a user is set,
                // RegistryKey.SetValue rejects null with ArgumentNullException.
                setval(_RegStr, "AWSEnable", value);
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
                return getval(_RegStr, "BackupEnable");
            }
            set
            {
                setval(_RegStr, "BackupEnable", value);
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
                // The backup and sync overlay flags are separate values, so either icon can be
                // hidden on its own; this class does not check which strings are accepted.
                return getval(_RegStr, "HideBackupOverlayIcon");
            }
            set
            {
                setval(_RegStr, "HideBackupOverlayIcon", value);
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
                return getval(_RegStr, "HideSyncOverlayIcon");
            }
            set
            {
                setval(_RegStr, "HideSyncOverlayIcon", value);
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
                return getval(_RegStr, "DisableSystemTrayIcon");
            }
            set
            {
                setval(_RegStr, "DisableSystemTrayIcon", value);
            }
        }
        public static String PCFolderID
        {
            get
            {
                // Returned exactly as stored, so an empty value ("") and a missing one (null) stay
                // distinct.
                return getval(_RegStr, "PCFolderID");
            }
            set
            {
                setval(_RegStr, "PCFolderID", value);
            }
        }
        /// <summary>
        /// AWS Setting 用 
        /// </summary>
        public static String MainSyncFolder
        {
            get
            {
                // Unlike MySyncFolderPath further down, this is read uncached, keeps any trailing
                // backslash and has a setter; it is a separate value.
                return getval(_RegStr, "MainSyncFolder");
            }
            set
            {
                setval(_RegStr, "MainSyncFolder", value);
            }
        }

        // 訪客用，是否備份 > 500 個
        public static String PCOverLimit
        {
            get
            {
                return getval(_RegStr, "PCOverLimit");
            }
            set
            {
                setval(_RegStr, "PCOverLimit", value);
            }
        }
        // CreateMySyncFolderShortcut
        public static String CreateMySyncFolderShortcut
        {
            get
            {
                return getval(_RegStr, "CreateMySyncFolderShortcut");
            }
            set
            {
                setval(_RegStr, "CreateMySyncFolderShortcut", value);
            }
        }
        /// <summary>
        /// 備份排程時間設定
        /// </summary>
        public static String BackupDay
        {
            get
            {
                // The schedule is kept as three separate strings (BackupDay, BackupStartTime,
                // BackupStopTime). This class neither parses them nor checks that the start comes
                // before the stop.
                return getval(_RegStr, "BackupDay");
            }
            set
            {
                setval(_RegStr, "BackupDay", value);
            }
        }
        public static String BackupStartTime
        {
            get
            {
                return getval(_RegStr, "BackupStartTime");
            }
            set
            {
                setval(_RegStr, "BackupStartTime", value);
            }
        }
        /// <summary>
        /// 備份排程時間設定
        /// </summary>
        public static String BackupStopTime
        {
            get
            {
                return getval(_RegStr, "BackupStopTime");
            }
            set
            {
                setval(_RegStr, "BackupStopTime", value);
            }
        }
        public static String GetStat
        {
            get
            {
                return getval(_RegStr, "GetStat");
            }
            set
            {
                setval(_RegStr, "GetStat", value);
            }
        }
        public static String TrayOK
        {
            get
            {
                return getval(_RegStr, "TrayOK");
            }
            set
            {
                setval(_RegStr, "TrayOK", value);
            }
        }
        /// <summary>
        /// tracing the downloads area since v3.0.9.x 
        /// </summary>
        public static String LastDownloadFile
        {
            get
            {
                // A single value that each write replaces, so it holds only the last string
                // written.
                return getval(_RegStr, "LastDownloadFile");
            }
            set
            {
                setval(_RegStr, "LastDownloadFile", value);
            }
        }
        /// <summary>
        /// mark for download sql dump table success or not, in log-off. v3.0.8.x canary system only.
        /// </summary>
        public static String DBNeedReload
        {
            get
            {
                return getval(_RegStr, "DBNeedReload");
            }
            set
            {
                setval(_RegStr, "DBNeedReload", value);
            }
        }
        /// <summary>
        /// cache the quota token from domain ws.
        /// </summary>
        public static String Token
        {
            get
            {
                // Holds the text that tokenString writes: SimpleEncrypt output made without a key,
                // or "" when cleared. Writing here directly does not reset the plain text that
                // tokenString has cached.
                return getval(_RegStr, "Token");
            }
            set
            {
                setval(_RegStr, "Token", value);
            }
        }
        public static String HasBackupNowItem
        {
            get
            {
                return getval(_RegStr, "HasBackupNowItem");
            }
            set
            {
                setval(_RegStr, "HasBackupNowItem", value);
            }
        }
        /// <summary>
        /// control for the demo site.
        /// </summary>
        public static String DisableSync
        {
            get
            {
                // The three demo-site switches are separate uncached values, so a change made
                // while the client runs is seen on the next read.
                return getval(_RegStr, "DisableSync");
            }
            set
            {
                setval(_RegStr, "DisableSync", value);
            }
        }

        /// <summary>
        /// control for the demo site.
        /// </summary>
        public static String DisableSyncAutomation
        {
            get
            {
                return getval(_RegStr, "DisableSyncAutomation");
            }
            set
            {
                setval(_RegStr, "DisableSyncAutomation", value);
            }
        }
        /// <summary>
        /// control for the demo site.
        /// </summary>
        public static String DisableBackupAutomation
        {
            get
            {
                return getval(_RegStr, "DisableBackupAutomation");
            }
            set
            {
                setval(_RegStr, "DisableBackupAutomation", value);
            }
        }
        /// <summary>
        /// customer value for decide how long to trigger MySyncFolder directory scan. unit: second
        /// </summary>
        public static String SyncScanInterval
        {
            get
            {
                // Seconds stored as text; a missing value reads as null, so callers need their own
                // default.
                return getval(_RegStr, "SyncScanInterval");
            }
            set
            {
                setval(_RegStr, "SyncScanInterval", value);
            }
        }
        /// <summary>
        /// mark for win7 login
        /// </summary>
        public static String NoNeedWin7ShortCut
        {
            get
            {
                return getval(_RegStr, "NoNeedWin7ShortCut");
            }
            set
            {
                setval(_RegStr, "NoNeedWin7ShortCut", value);
            }
        }
        /// <summary>
        /// mark for computer mapping
        /// </summary>
        public static String ComputerSeq
        {
            get
            {
                return getval(_RegStr, "ComputerSeq");
            }
            set
            {
                setval(_RegStr, "ComputerSeq", value);
            }
        }
        /// <summary>
        /// mark for computer mapping
        /// </summary>
        public static String BackupFolderName
        {
            get
            {
                return getval(_RegStr, "BackupFolderName");
            }
            set
            {
                setval(_RegStr, "BackupFolderName", value);
            }
        }
        /// <summary>
        /// mark for mysyncfolder mapping popup
        /// </summary>
        public static String HideMySyncFolderPopUP
        {
            get
            {
                // Each popup flag is its own value and nothing here links them; for example,
                // setting NeedBackup leaves the HideBackupPopUP_ values unchanged.
                return getval(_RegStr, "HideMySyncFolderPopUP");
            }
            set
            {
                setval(_RegStr, "HideMySyncFolderPopUP", value);
            }
        }
        /// <summary>
        /// mark for mysyncfolder mapping popup
        /// </summary>
        public static String ShowBackupPopUP_NoBackupInterval
        {
            get
            {
                return getval(_RegStr, "ShowBackupPopUP_NoBackupInterval");
            }
            set
            {
                setval(_RegStr, "ShowBackupPopUP_NoBackupInterval", value);
            }
        }
        /// <summary>
        /// mark for mysyncfolder mapping popup
        /// </summary>
        public static String HideBackupPopUP_NoBackup
        {
            get
            {
                return getval(_RegStr, "HideBackupPopUP_NoBackup");
            }
            set
            {
                setval(_RegStr, "HideBackupPopUP_NoBackup", value);
            }
        }
        /// <summary>
        /// mark for mysyncfolder mapping popup
        /// </summary>
        public static String NeedBackup
        {
            get
            {
                return getval(_RegStr, "NeedBackup");
            }
            set
            {
                setval(_RegStr, "NeedBackup", value);
            }
        }
        /// <summary>
        /// mark for mysyncfolder mapping popup
        /// </summary>
        public static String HideBackupPopUP_Schedule
        {
            get
            {
                return getval(_RegStr, "HideBackupPopUP_Schedule");
            }
            set
            {
                setval(_RegStr, "HideBackupPopUP_Schedule", value);
            }
        }

        /// <summary>
        /// ensure there is no tailing backslash
        /// </summary>
        public static string MySyncFolderPath
        {
            get
            {
                // Reads the registry only while the cache is null or empty. Once a path has been
                // found, it is kept for the life of the process, and this property has no setter
                // or reset.
                if (String.IsNullOrEmpty(_MySyncFolderPath))
                {
                    _MySyncFolderPath = getval(_RegStr, "MySyncFolderPath");
                    // Removes one trailing backslash: "D:\Sync\" becomes "D:\Sync", and a drive
                    // root "D:\" becomes "D:". A null value stays null and is read again on the
                    // next access.
                    if (_MySyncFolderPath != null && _MySyncFolderPath.EndsWith(@"\"))
                    {
                        _MySyncFolderPath = _MySyncFolderPath.Substring(0, _MySyncFolderPath.Length - 1);
                    }
                }
                return _MySyncFolderPath;
            }
        }

        public static string ComputerNickname
        {
            get
            {
                if (String.IsNullOrEmpty(_ComputerNickname))
                {
                    _ComputerNickname = getval(_RegStr, "ComputerNickname");
                }
                // When the registry gives nothing, the machine name is used and cached. A nickname
                // saved after that point is therefore not read again in this process.
                if (String.IsNullOrEmpty(_ComputerNickname))
                {
                    _ComputerNickname = Environment.MachineName;
                }
                return _ComputerNickname;
            }
            set
            {
                // Writes only to the registry, not to _ComputerNickname, so once the getter has
                // cached a name it keeps returning that name.
                setval(_RegStr, "ComputerNickname", value);
            }
        }

        public static string tokenString
        {
            get
            {
                if (string.IsNullOrEmpty(_tokenString))
                {
                    SimpleEncrypt se = new SimpleEncrypt();
                    // Decrypts the stored Token with SimpleEncrypt and no key, reversing the
                    // setter. A non-empty result is cached, so later direct writes to Token are
                    // not seen.
                    _tokenString = se.StringDecrypt(Token);
                }
                return _tokenString;
            }
            set
            {
                // The cache takes the plain value before the registry write, so the getter returns
                // it even when no user is set and setval drops the write.
                _tokenString = value;
                if (string.IsNullOrEmpty(value))
                {
                    // Null or empty clears the stored token to "" instead of deleting the value;
                    // on its next read the getter passes that "" to StringDecrypt.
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
