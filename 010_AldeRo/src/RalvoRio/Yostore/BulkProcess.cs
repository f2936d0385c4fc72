/*
 * Holds the state of one sync and backup worker and works out where it operates. At construction
 * it finds which installed product this executable belongs to by matching its startup folder
 * against install paths in the machine registry. It then derives temp download and upload folders
 * and a mirror folder from that product's display name and work ID. Per-user settings are read and
 * written under a current-user key that GetRealProductCurrentUserRegPath redirects to the
 * product's subkey, and the business, team and collaboration roots are computed on first use and
 * cached in public fields. Two one-second timers start in the constructor, and getMySyncFolderID
 * asks the server for the sync root ID.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Xml;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Net.NetworkInformation;
using System.Security;
using Microsoft.VisualBasic;
using System.Management;
using System.Collections;
using System.Threading;
using System.IO.Compression;
using System.Collections.Generic;
using System.Timers;
using System.Globalization;
using System.Security.Cryptography;
using Obsaza.Utility;
using WeldeBex;

namespace RalvoRio.Yostore
{
    partial class BulkProcess
    {
        //正常動作相關參數
        public int MaxReplaceKeyLength = 150;            //最長替換KEY字串  Begin_length+End_Length
        public int ReplaceKeyPreFixLength = 100;             //替換KEY字串的開頭部分字串長度 1000,011 -> 1001

        //連線相關參數
        public int MaxConnRetryCount_NotFailFunction = 10;
        public int MaxConnRetrySleepSec_NotFailFunction = 3;
        public int MaxConnRetryCount = 3;
        public int MaxConnRetrySleep = 3;
        private int ErrMaxRetryCount = 2;
        private int ErrRetrySleepSec = 3;
        private bool multi_retry = true;

        private LogHandler logger;
        public bool PrivateCollaborationEnable = true;

        //Private相關
        public bool PrivateOpenIDLogin = false;
        public bool PrivateSAMLLogin = false;
        public bool isPrivate = false;

        #region "ProductFullName"
        public bool HomeCloud_isHomeCloud = false;
        public string strWorkID = "";
        public string strProductFullName = "";
        public string strPanelAPFileName = "";
        public string strProductName = "";
        /// <summary>
        /// Returns the name used for the temp folder names built in the constructor. A null or
        /// empty strProductFullName, or any casing of "webstorage", falls back to a fixed default
        /// name, so the temp folders still get a valid segment when GetWorkIDInfo found nothing.
        /// </summary>
        string ProductFullName()
        {
            if (strProductFullName == null ||
                strProductFullName == "" ||
                strProductFullName.ToLower() == "webstorage")
                return "BRIVERIA WebStorage";
            else
                return strProductFullName;
        }
        #endregion

        #region "HomeCloud_isLocalAccess"
        /// <summary>
        /// Reads the HCLA value from the product's current-user key and returns true only when it
        /// is the string "1".
        /// </summary>
        public bool HomeCloud_isLocalAccess()
        {
            bool returnBool = false;
            try
            {
                // Reg_GetCurrentUser returns null when the key can't be opened, and a value that
                // is not a string fails the cast. Both throw here and land in the catch, which
                // yields false.
                if ((string)Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore")).GetValue("HCLA") == "1")
                    returnBool = true;
                else
                    returnBool = false;
            }
            catch (Exception e)
            {
                returnBool = false;
            }
            return returnBool;
        }
        #endregion 

        #region "GetRealProductCurrentUserRegPath"
        /// <summary>
        /// Redirects a path under software\obsaza\omnistore to the detected product's own subkey.
        /// With strProductName "abc", "Software\OBSAZA\OmniStore\YoStore" becomes
        /// "software\obsaza\omnistore\abc". If no product was detected, the path is returned
        /// unchanged.
        /// </summary>
        string GetRealProductCurrentUserRegPath(string RegPath)
        {
            string str1 = RegPath,
                match1 = "software\\obsaza\\omnistore";
            if (strProductName.Length > 0)
            {
                // The check runs on the lower-cased path, so an input whose casing differs still
                // counts as already pointing at the product subkey, and it is then returned with
                // its original casing.
                if (RegPath.ToLower(CultureInfo.InvariantCulture).IndexOf(match1 + "\\" + strProductName) >= 0)
                {
                    str1 = RegPath;
                }
                else if (RegPath.ToLower(CultureInfo.InvariantCulture).IndexOf(match1 + "\\yostore") >= 0)
                {
                    // When the product name is already present, the path above is returned with
                    // its original casing, but both rewrite branches return the path lower-cased.
                    str1 = RegPath.ToLower(CultureInfo.InvariantCulture).Replace(match1 + "\\yostore", match1 + "\\" + strProductName);
                }
                else
                {
                    // A path under omnistore that does not name yostore gets the product inserted
                    // right after omnistore. For example, "Software\OBSAZA\OmniStore\Other" with
                    // product "abc" becomes "software\obsaza\omnistore\abc\other". A path without
                    // the omnistore prefix is only lower-cased, because Replace finds nothing to
                    // change.
                    str1 = RegPath.ToLower(CultureInfo.InvariantCulture).Replace(match1, match1 + "\\" + strProductName);
                }
            }
            return str1;
        }
        #endregion

        #region tools
        [DllImport("shell32.dll")]
        public static extern void SHChangeNotify(HChangeNotifyEventID eventID, HChangeNotifyFlags flags, [MarshalAs(UnmanagedType.LPWStr)]string dwItem1, IntPtr item2);

        /// <summary>
        /// Detects which installed product owns this executable and loads its work ID, panel file
        /// name and full name into the str fields. It does nothing if the startup path is blank.
        /// Every registry read swallows its own failure, including OpenSubKey returning null for a
        /// missing key, so a partial result is possible.
        /// </summary>
        void GetWorkIDInfo()
        {
            string[] products = null;
            string path = Application.StartupPath;
            if (path.Trim().Length > 0)
            {
                try
                {
                    // The value names under the Product key are product names. The data of each
                    // value is that product's install folder.
                    products = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                     "SOFTWARE\\OBSAZA\\OmniStore\\Product", false).GetValueNames();
                }
                catch
                {
                }

                // A missing native key leaves products null. The 32-bit view under Wow6432Node is
                // tried next.
                if (products == null)
                {
                    try
                    {
                        products = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                        "SOFTWARE\\Wow6432Node\\OBSAZA\\OmniStore\\Product", false).GetValueNames();
                    }
                    catch
                    { }
                }
                // A native key that exists but holds no values also falls through to the
                // Wow6432Node view.
                if (products != null && products.Length == 0)
                {
                    try
                    {
                        products = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                        "SOFTWARE\\Wow6432Node\\OBSAZA\\OmniStore\\Product", false).GetValueNames();
                    }
                    catch
                    { }
                }

                if (products != null && products.Length > 0)
                {
                    string apPath = "";
                    // Both sides of the comparison are lower-cased with the current culture and
                    // forced to end in a backslash. For example, startup "C:\Apps\Sync" and
                    // registry value "C:\Apps\Sync\" both become "c:\apps\sync\" and match.
                    apPath = path.ToLower(CultureInfo.CurrentCulture);
                    if (!apPath.EndsWith(@"\")) apPath += @"\";
                    // The loop does not stop at the first match, so if several products list the
                    // same folder, the last one enumerated wins.
                    foreach (string product in products)
                    {
                        try
                        {
                            string temp = "";
                            try
                            {
                                temp = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                                           "SOFTWARE\\OBSAZA\\OmniStore\\Product", false).GetValue(product, "").ToString().ToLower(CultureInfo.CurrentCulture);
                            }
                            catch { }
                            // An empty native value for this product falls back to the same value
                            // name in the 32-bit view.
                            if (temp.Trim().Length == 0)
                            {
                                try
                                {
                                    temp = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                                               "SOFTWARE\\Wow6432Node\\OBSAZA\\OmniStore\\Product", false).GetValue(product, "").ToString().ToLower(CultureInfo.CurrentCulture);
                                }
                                catch
                                {
                                }
                            }
                            if (!temp.EndsWith(@"\"))
                            {
                                temp += @"\";
                            }
                            if (temp == apPath)
                            {
                                strProductName = product;
                            }

                        }
                        catch
                        {
                        }
                    }
                }


                // With no matching product, strWorkID stays empty, and the constructor's mirror
                // path then ends in a bare "aws\" folder.
                if (strProductName.Trim().Length > 0)
                {
                    try
                    {
                        // The WORKID, PNAME and PFNAME subkeys each hold one value per product,
                        // named after the product. GetValue with a default of "" gives an empty
                        // string when that product has no entry.
                        strWorkID = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                            "SOFTWARE\\OBSAZA\\OmniStore\\Product\\WORKID", false).GetValue(strProductName, "").ToString();
                        strPanelAPFileName = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                        "SOFTWARE\\OBSAZA\\OmniStore\\Product\\PNAME", false).GetValue(strProductName, "").ToString();
                        strProductFullName = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                            "SOFTWARE\\OBSAZA\\OmniStore\\Product\\PFNAME", false).GetValue(strProductName, "").ToString();
                    }
                    catch
                    {
                    }
                    try
                    {
                        // Only an empty work ID from the native view triggers reading all three
                        // values again from the 32-bit view. The panel and full names are
                        // overwritten there too.
                        if (strWorkID == "")
                        {
                            strWorkID = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                                "SOFTWARE\\Wow6432Node\\OBSAZA\\OmniStore\\Product\\WORKID", false).GetValue(strProductName, "").ToString();
                            strPanelAPFileName = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                            "SOFTWARE\\Wow6432Node\\OBSAZA\\OmniStore\\Product\\PNAME", false).GetValue(strProductName, "").ToString();
                            strProductFullName = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                                "SOFTWARE\\Wow6432Node\\OBSAZA\\OmniStore\\Product\\PFNAME", false).GetValue(strProductName, "").ToString();
                        }
                    }
                    catch
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Returns the CurrentUser value from the product's key. A missing value or any failure
        /// gives "", which the path methods treat as "no registry override".
        /// </summary>
        string getCurrentUser()
        {
            try
            {
                string CurrentUser = "";
                Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(
                    GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));
                CurrentUser = (string)regkey.GetValue("CurrentUser");
                if (CurrentUser == null) CurrentUser = "";
                regkey.Close();
                return CurrentUser;
            }
            catch
            {
                return "";
            }
        }
        #endregion

        #region path
        /// <summary>
        /// Takes only the first character of the AppData path, its drive letter, and builds a root
        /// on that drive. The constructor later replaces this with a path that has strWorkID
        /// appended.
        /// </summary>
        string mirrorFolderPath = System.Environment.GetFolderPath(
            Environment.SpecialFolder.ApplicationData).Substring(0, 1) + ":\\aws";
        /// <summary>
        /// The result is cached in inMainLocalBusinessFolderPath after the first successful call,
        /// so later registry or userID changes are not picked up. On an exception the cache is left
        /// as it was, possibly empty, and that value is returned, so the next call tries again.
        /// </summary>
        public string mainLocalBusinessFolderPath()
        {
            if (!string.IsNullOrEmpty(inMainLocalBusinessFolderPath))
                return inMainLocalBusinessFolderPath;

            try
            {
                string p = "";
                string udPath = "";
                // The default is on the AppData drive and contains userID. Calling this before
                // userID is set caches a path with an empty user segment.
                p = System.Environment.GetFolderPath(
                    Environment.SpecialFolder.ApplicationData).Substring(0, 1) + ":\\Briveria WebStorage\\" + userID + "\\Project Space\\";
                if (getCurrentUser() != "")
                {
                    string currUsername = getCurrentUser();
                    udPath = (string)Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(
                        "Software\\OBSAZA\\OmniStore\\YoStore\\" + currUsername + "\\BackupSetting\\Business")).GetValue("MyBusinessFolderPath");
                    // A trailing backslash is cut here and added back below, so the override
                    // always ends in exactly one backslash.
                    if (udPath != null && udPath.EndsWith(@"\"))
                        udPath = udPath.Substring(0, udPath.Length - 1);
                }
                if (udPath != null && udPath != "")
                {
                    p = udPath;
                    if (!p.EndsWith(@"\"))
                        p = p + "\\";
                }
                // Only this method and mainLocalCollaborationPath create their folder.
                // Directory.CreateDirectory does nothing when the folder exists.
                if (!Directory.Exists(p))
                {
                    Directory.CreateDirectory(p);
                }

                inMainLocalBusinessFolderPath = p;
            }
            catch
            {

            }
            return inMainLocalBusinessFolderPath;
        }

        /// <summary>
        /// Same caching and override pattern as mainLocalBusinessFolderPath. It reads
        /// MyTeamFolderPath from the BackupSetting key itself, not its Business subkey, and it
        /// never creates the folder.
        /// </summary>
        public string mainLocalTeamFolderPath()
        {
            if (!string.IsNullOrEmpty(inMainLocalTeamFolderPath))
                return inMainLocalTeamFolderPath;

            try
            {
                string p = "";
                string udPath = "";
                p = System.Environment.GetFolderPath(
                    Environment.SpecialFolder.ApplicationData).Substring(0, 1) + ":\\Briveria WebStorage\\" + userID + "\\TeamFolder\\";
                if (getCurrentUser() != "")
                {
                    string currUsername = getCurrentUser();
                    udPath = (string)Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(
                        "Software\\OBSAZA\\OmniStore\\YoStore\\" + currUsername + "\\BackupSetting")).GetValue("MyTeamFolderPath");
                    if (udPath != null && udPath.EndsWith(@"\"))
                        udPath = udPath.Substring(0, udPath.Length - 1);
                }
                if (udPath != null && udPath != "")
                {
                    p = udPath;
                    if (!p.EndsWith(@"\"))
                        p = p + "\\";
                }

                inMainLocalTeamFolderPath = p;
            }
            catch
            {

            }
            return inMainLocalTeamFolderPath;
        }

        /// <summary>
        /// The default folder name depends on isPrivate at the time of the first successful call.
        /// Because the result is cached, changing isPrivate later does not change the returned
        /// path.
        /// </summary>
        public string mainLocalCollaborationPath()
        {
            if (!string.IsNullOrEmpty(inMainLocalCollaborationPath))
                return inMainLocalCollaborationPath;

            try
            {
                string p = "";
                string udPath = "";
                string defaultPath = System.Environment.GetFolderPath(
                    Environment.SpecialFolder.ApplicationData).Substring(0, 1) + ":\\Briveria WebStorage";

                if (isPrivate)
                    p = defaultPath + "\\" + userID + "\\ShareToMeFolder\\";
                else
                    p = defaultPath + "\\" + userID + "\\CollaborationFolder\\";

                if (getCurrentUser() != "")
                {
                    string currUsername = getCurrentUser();
                    udPath = (string)Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(
                       "Software\\OBSAZA\\OmniStore\\YoStore\\" + currUsername + "\\BackupSetting")).GetValue("MyCollaborationPath");
                    if (udPath != null && udPath.EndsWith(@"\"))
                        udPath = udPath.Substring(0, udPath.Length - 1);
                }
                if (udPath != null && udPath != "")
                {
                    p = udPath;
                    if (!p.EndsWith(@"\"))
                        p = p + "\\";
                }
                // The folder is created only while PrivateCollaborationEnable is true. Otherwise a
                // missing folder is still cached and returned.
                if (!Directory.Exists(p) && PrivateCollaborationEnable)
                {
                    Directory.CreateDirectory(p);
                }

                inMainLocalCollaborationPath = p;
            }
            catch
            {

            }
            return inMainLocalCollaborationPath;
        }
        #endregion

        #region 傳進來的參數
        public string triggerfullPath = "";
        public string triggerParentFolderID = "";
        public bool triggerBackupStatus;
        /// <summary>
        /// The Unix epoch.
        /// </summary>
        private DateTime unix_start_time = new DateTime(1970, 1, 1);
        public string logit = "";
        public string logPath = "";
        public string versionString = "";
        public string serviceGatewayURL = "";
        public string servicePortalURL = "";
        public ServerURL SURL1;
        public string userID = "";
        public string userPassword = "";
        public string userLanguage = "";
        public string userEmail = "";
        public string encryptedAPI = "1";
        public string tokenString = "";
        public string etagString = "";
        public string packageDisplay = "";
        public string maxfilesize = "";
        public string proxyIP = "";
        public string proxyPort = "";
        public string proxyID = "";
        public string proxyPassword = "";
        public string proxyDomain = "";
        public string enableProxy = "0";
        /// <summary>
        /// Kept as a string and initialized to "10001".
        /// </summary>
        public string sequenceID = "10001";
        public string stringProgKey = "";

        //Timer
        System.Timers.Timer postTimer;

        /// <summary>
        /// Handled by delCheckTimer_Tick, which stops and restarts it around each run.
        /// </summary>
        System.Timers.Timer delCheckTimer;

        //其它參數
        public string lastChangeSeq = "";                   //最後運作到的changesequence
        private string currentChangeSeq = "";     //目前的changesequence
        private string mainSyncFolderID = "";     //同步區 ID(用上傳下載)
        public string mainSyncFolderPath = "";    //ROOT路徑

        public string inMainLocalCollaborationPath = ""; //協作區
        public string inMainLocalTeamFolderPath = ""; //專案區
        public string inMainLocalBusinessFolderPath = ""; //工作區

        //事件42相關
        public string strEventType = "";
        public string strErrMsg242 = "";
        public string strNotExist = "";

        //eme資料
        public string eth0MACAddress = "";
        public string stringUUID = "";
        public string stringManufacturer = "";                //廠商
        public string stringProductName = "";                 //型號
        public string stringSystemSerialNumber = "";          //S/N

        //其它路徑
        public string downloadTempPath = "";
        public string uploadTempPath = "";

        public string ComputerSeq = "";
        public int packageQuota = 0;
        public int usedQuota = 0;

        public bool uploadingFlag = false;


        public string mainSyncFolder = "";         //我的同步清單

        /// <summary>
        /// These arrays, like the backup and exclude arrays below, have a fixed 100 slots, so an
        /// index above 99 throws IndexOutOfRangeException. The count fields are separate ints
        /// beside them.
        /// </summary>
        public string[] specialFolderLastChangeSeq = new string[100];   //最後運作到的changesequence
        public string[] specialFolderIDList = new string[100];               //目錄ID清單。
        public string[] specialFolderDisplayList = new string[100];          //目錄顯示名稱。
        public string[] specialFolderUserIDList = new string[100];           //目錄擁有者UserID
        public string[] specialFolderLocalPathList = new string[100];        //目錄LocalPath清單。
        public string[] specialFolderPrivilegeList = new string[100];        //privilege   
        public string[] specialFolderExtList = new string[100]; //可以做的副檔名( 沒有東西代表全部 '-代表全部NETXXXX, 1代表二進位, 2代表檔案, 3代表目錄
        public long[] specialFolderFileSizeLimitList = new long[100];        //檔案尺寸限制(0:no limit)
        public string[] specialFolderUnSyncList = new string[100];           //同步狀態 沒有東西代表同步 X代表不同步

        public string Business_BusinessFolderPath = "";                // Project Space filePath
        public int specialFolderListCount;                    //特別目錄數量。

        //備份目錄
        public string[] backupFolderLastChangeSeq = new string[100];         //最後運作到的changesequence註冊完建立parent來源目錄
        public string[] backupFolderIDList = new string[100];                //目錄ID清單。註冊完建立cloudfolderid 目錄ID清單來源目錄
        public string[] backupFolderDisplayList = new string[100];           //目錄顯示名稱。註冊完建立cloudParentFolderName 目錄名稱來源目錄
        public string[] backupFolderLocalPathList = new string[100];         //目錄LocalPath清單。註冊完建立Local Directory來源目錄
        public int backupFolderListCount;                     //備份目錄數量。


        //---不備份目錄
        public string[] backupExcludeFolderLastChangeSeq = new string[100];         //最後運作到的changesequence
        public string[] backupExcludeFolderIDList = new string[100];                 //目錄ID清單。
        public string[] backupExcludeFolderDisplayList = new string[100];            //目錄顯示名稱。
        public string[] backupExcludeFolderLocalPathList = new string[100];          //目錄LocalPath清單。
        public int backupExcludeFolderListCount;             //不備份目錄數量。

        // TeamFolderID
        public string TeamFolderID = "";

        //MirrorReplaceKeyDeCulture
        public CultureInfo MirrorReplaceKeyDeCulture = CultureInfo.CurrentCulture;//="de-DE" ="en-US" ="zh-TW" or "zh-CN"

        //PCFolderID
        public string PCFolderID = "";

        //BackupFolderName
        public string BackupFolderName = "";



        //庫存事件42資料
        public string strError200MSG = "";

        //語系
        internal Hashtable languageString;


        public string lasterror = "";


        private int triggerMainSyncUploadFileCount = 0;
        private int triggerBackupUploadFileCount = 0;

        public int scanMainSyncUploadFileCount = 0;
        public int scanMainSyncDownloadFileCount = 0;

        public string MSG1 = "";
        public string MSG2 = "";
        public string MSG3 = "";
        public string MSG4 = "";
        public string MSG5 = "";
        public string MSG6 = "";
        public string MSG_Normal_CurrentPackage = "";
        public string MSG_Normal_CurrentPackage1 = "";
        public string MSG_Normal_CurrentPackage2 = "";
        public bool isBackupNowItem = false;

        /// <summary>
        /// Not initialized here; it stays null until something assigns it.
        /// </summary>
        public List<string> lostFileList;
        SimpleEncrypt enc = new SimpleEncrypt();

        #endregion
        #region Flag
        bool dropDeleteProcess = false;

        public bool dropTriggerProcess = false;
        public bool syncFromServerinProcess = false;
        public bool dropSyncFromServer = false;

        //刪除處理 path/path
        private Hashtable tempDeleteEventPath = new Hashtable();
        /// <summary>
        /// Keyed by the same paths as tempDeleteEventPath, holding the folder ID to delete. An
        /// empty ID means the entry is dropped without a server call.
        /// </summary>
        private Hashtable tempDeletePathID = new Hashtable();
        /// <summary>
        /// Entries are sent once they are at least twice this old, which is 1000 ms at the default
        /// 500.
        /// </summary>
        private int deleteEventWaitMSec = 500;
        #endregion

        #region 兩種不同內容的process

        //用processGuid比對進來的process是否一致
        private string ProcessGuid = Guid.NewGuid().ToString();
        #endregion

        OverBulkProcessData OBPD;
        PublicFunction PF;
        private string PCID2 = "";

        //gzip
        private bool UseGZIP = true;

        //
        // Data
        //
        #region common

        /// <summary>CPU使用率用來判斷delay的時間用(預設500ms)，當rate<0:一律執行                  </summary>
        private float DelayActionByCPURate = -1;
        int DelayActionByCPUCheckMSec = 500;
        /// <summary>
        /// Created with the parameterless constructor.
        /// </summary>
        PerformanceCounter cpuCounter = new PerformanceCounter();

        public Hashtable APICallList = new Hashtable();

        //---工作區資料
        public bool UploadableFileExtension_ON = false;
        public string UploadableFileExtension_WhiteList = "";
        public string UploadableFileExtension_BlackList = "";
        #endregion
        //
        //Log
        //

        bool ShowAllLog = false;
        public string downloadFile_now = "";

        private Hashtable SelectiveSyncRule = null;//在Update的時候更新(1:common;2:personal)
        private Hashtable SelectiveTeamRule = null;//在Update的時候更新(1:common;2:personal)

        private bool syncFromServer_Locking = false;//add 滾到最後一行
        //服務路徑與本機路徑衝突處理
        internal string nowServerMovePath = "";//此次搬不動的路徑
        internal DateTime nowServerMovePathTime = DateTime.Now;//當前時間

        internal string nowLocalDeletePath = "";//此次誤刪的路徑
        internal DateTime nowLocalDeleteTime = DateTime.Now;//當前時間

        protected object currentLocker = new object();

        #region "防止事件42 誤刪大量file"
        private bool ClearErrorFileInFolder_Bool = true;
        /// <summary>
        /// Values follow the Windows SHCNF constants. SHCNF_PATH, SHCNF_PATHUNICODE and SHCNF_PATHW
        /// share 0x0005, and SHCNF_FLUSHANDWAIT is the same value as SHCNF_FLUSH.
        /// </summary>
        [Flags]
        public enum HChangeNotifyFlags
        {
            SHCNF_DWORD = 0x0003,
            SHCNF_FLUSH = 0x1000,
            SHCNF_FLUSHNOWAIT = 0x3000,
            SHCNF_FLUSHANDWAIT = SHCNF_FLUSH,
            SHCNF_IDLIST = 0x0000,
            SHCNF_IDLIST2 = 0x0002,
            SHCNF_PATHA = 0x0001,
            SHCNF_PATH = 0x0005,
            SHCNF_PATHUNICODE = 0x0005,
            SHCNF_PATHW = 0x0005
        }

        #endregion

        /// <summary>
        /// The order matters. logger must be set before the directory step, whose catch logs, and
        /// GetWorkIDInfo must run before the temp paths, because ProductFullName and strWorkID
        /// depend on it. The timers start before the registry version read at the end.
        /// </summary>
        public BulkProcess(ref OverBulkProcessData OverBPData,ref ServerURL inSERUL,ref PublicFunction inPF
            ,ref LogHandler inlogger
            )
        {
                SURL1 = inSERUL;



                OBPD = OverBPData;//in



                PF = inPF;

                logger = inlogger; 


            //取得運作目錄相關

        try
        {
                // Any exception here skips the remaining path assignments. downloadTempPath and
                // uploadTempPath then stay "", and mirrorFolderPath keeps its field initializer
                // value.
                GetWorkIDInfo();
                //計算Download/upload/Mirrorfolder等的路徑
                downloadTempPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                    + "\\" + ProductFullName() + @"\TempDownload";
                uploadTempPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                    + "\\" + ProductFullName() + @"\TempUpload";
                // For example, a work ID "W1" on an AppData path starting with "C" gives
                // "C:\aws\W1".
                mirrorFolderPath = System.Environment.GetFolderPath(
                    Environment.SpecialFolder.ApplicationData).Substring(0, 1) + ":\\aws\\" + strWorkID ;
        }
        catch
        {
        }


            //路徑建立
            try
            {
                // All three creations share one try, so a failure on the first skips the other
                // two. The log below then prints only the download and upload paths.
                Directory.CreateDirectory(downloadTempPath);
                Directory.CreateDirectory(uploadTempPath);
                Directory.CreateDirectory(mirrorFolderPath);
            }
            catch
            {
                logger.debugLog("ERROR", "Directory creation error.");
                logger.debugLog("ERROR", "Download Path: " + downloadTempPath);
                logger.debugLog("ERROR", "Upload Path: " + uploadTempPath);
            }


            //Initial Timer物件

            postTimer = new System.Timers.Timer();//
            // System.Timers.Timer raises Elapsed on thread-pool threads, so these handlers run
            // concurrently with the rest of the class.
            postTimer.Elapsed += new System.Timers.ElapsedEventHandler(postTimer_Tick);
            // Both timers tick once per second from here on: postTimer writes the heartbeat that
            // the tray reads, delCheckTimer handles the queued deletes.
            postTimer.Interval = 1000;
            postTimer.Start();

            delCheckTimer = new System.Timers.Timer();
            delCheckTimer.Elapsed += new System.Timers.ElapsedEventHandler(delCheckTimer_Tick);
            delCheckTimer.Interval = 1000;
            delCheckTimer.Enabled = true;
            delCheckTimer.Start();


            //Initial Timer物件 end

            //EME Split
            int i = 0;
            // The manufacturer is cut at the first double space, so single spaces inside it
            // survive. For example, "ABC DEF  X" becomes "ABC DEF".
            i = stringManufacturer.IndexOf("  ");
            if (i >= 0)
            {
                stringManufacturer = stringManufacturer.Substring(0, i);
            }

            // The serial number and model are cut at the first single space. For example, "SN123
            // extra" becomes "SN123".
            i = stringSystemSerialNumber.IndexOf(" ");
            if (i >= 0)
            {
                stringSystemSerialNumber = stringSystemSerialNumber.Substring(0, i);
            }

            i = stringProductName.IndexOf(" ");
            if (i >= 0)
            {
                stringProductName = stringProductName.Substring(0, i);
            }


            //EME End End
            try
            {
                Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(
                    GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));
                // A missing Version value leaves versionString null. A null regkey throws here,
                // and the outer catch leaves both settings at their defaults.
                versionString = (string)regkey.GetValue("Version");
                try
                {
                    // Only the exact string "1" turns on full logging.
                    if ((string)regkey.GetValue("DebugShowAll") == "1")
                        ShowAllLog = true;
                }
                catch
                {
                    ShowAllLog = false;
                }
                regkey.Close();
                regkey = null;
            }
            catch
            {
            }

        }
        #region "Reg_GetCurrentUser"
        /// <summary>
        /// Uses CreateSubKey, so the key is opened if it exists and created under HKEY_CURRENT_USER
        /// if not, with read/write access to the subtree. On failure it logs and returns null.
        /// Every caller in this class calls it inside a try, where the null then surfaces as a
        /// caught exception.
        /// </summary>
        private Microsoft.Win32.RegistryKey Reg_GetCurrentUser(string regPath)
        {
            Microsoft.Win32.RegistryKey reg = null;
            try
            {
                reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(regPath,
                    Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
            }
            catch (Exception e)
            {
                logger.debugLog("INFO", "Reg_GetCurrentUser1 error:" + e.Message);
            }
            return reg;
        }

        /// <summary>
        /// Same as the single-argument overload, but the caller chooses the permission check.
        /// </summary>
        private Microsoft.Win32.RegistryKey Reg_GetCurrentUser(string regPath, Microsoft.Win32.RegistryKeyPermissionCheck RegistryKeyPermission)
        {
            Microsoft.Win32.RegistryKey reg = null;
            try
            {
                reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(regPath,
                    RegistryKeyPermission);
            }
            catch (Exception e)
            {
                logger.debugLog("INFO", "Reg_GetCurrentUser2 error:" + e.Message);
            }
            return reg;
        }
        #endregion
        #region 計時器相關
        /// <summary>
        /// Each tick writes the current local time to SystemTrayStatus. In a .NET custom format the
        /// "/" and ":" are replaced by the current culture's date and time separators.
        /// </summary>
        private void postTimer_Tick(object sender, System.Timers.ElapsedEventArgs e)
        {
            DateTime newt = DateTime.Now;

            try
            {
                Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"),
                    Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
                regkey.SetValue("SystemTrayStatus", newt.ToString("yyyy/MM/dd HH:mm:ss"));
                regkey.Close();
            }
            catch (Exception ex)
            {
                logger.debugLog("ERROR", "postTimer_Tick err:" + ex.Message);
            }

        }

        /// <summary>
        /// Sends delayed folder deletes to the server. Each entry in tempDeleteEventPath that has
        /// aged at least 2 × deleteEventWaitMSec triggers deleteFolderFile for its ID, then a
        /// mirror update and a history entry on success. Both tables are cleared of that path
        /// either way.
        /// </summary>
        private void delCheckTimer_Tick(object sender, System.Timers.ElapsedEventArgs ex)
        {
            // Stopping first means a slow server delete cannot overlap with the next one-second
            // tick. The timer is restarted only after all work below is done.
            delCheckTimer.Stop();
            delCheckTimer.Enabled = false;

            try
            {
                if (tempDeleteEventPath != null && tempDeleteEventPath.Count > 0)
                {
                    foreach (object key in tempDeleteEventPath.Keys)
                    {
                        try
                        {
                            long ticks = (long)tempDeleteEventPath[key];
                            TimeSpan ts = new TimeSpan(DateTime.Now.Ticks - ticks);
                            // Worked example with the default 500 ms: an event recorded at time t
                            // is skipped at t+600 ms and handled on the first tick at or after
                            // t+1000 ms.
                            if (ts.TotalMilliseconds >= deleteEventWaitMSec * 2)
                            {
                                string filePath = "";
                                filePath = (string)key;

                                string FID = "";
                                FID = (string)tempDeletePathID[filePath];

                                // The user ID of the special folder that owns the path is passed
                                // along with the delete.
                                string cuid = GetspecialFolderUerId(filePath);

                                // With an empty ID the cloud call is skipped, but the entry is
                                // still removed below.
                                if (FID != "")
                                {
                                    if (deleteFolderFile("FOLDER", FID, false, cuid))
                                    {
                                        logger.debugLog("INFO", "delete cloud folder ok");

                                        DeleteFitemChangeMirrorValue(false, filePath, "delCheckTimer_Tick");
                                        logger.addHistory("delete:" + filePath, "OK", false);
                                    }
                                    else //基本上不會變成刪除失敗，但還是保留等一下可以做log print out
                                    {
                                        //因為刪除如果失敗的話，就代表有其他問題，這邊不作特別動作
                                        logger.debugLog("INFO", "delete fail");
                                        logger.addHistory("delete:" + filePath, "Fail", false);
                                    }
                                }

                                // The path is removed from both tables so it is not sent again,
                                // whether the delete succeeded or failed.
                                tempDeletePathID.Remove(filePath);
                                tempDeleteEventPath.Remove(filePath);
                            }
                        }
                        catch
                        {
                        }

                    }

                }
            }
            catch
            {
            }

            // Re-enabled outside the try so the timer keeps running even after an exception.
            delCheckTimer.Enabled = true;
            delCheckTimer.Start();

        }
        #endregion end of 計時器相關

        #region File Object Data Processing Function

        #region 取得sync 根目錄FID
        /// <summary>
        /// Returns the ID of the user's sync root folder, or "" on any failure. Status 2 also
        /// clears the stored token, and statuses 20 and 22 hand off to the password-reset handler.
        /// </summary>
        public string getMySyncFolderID()
        {
            string soapText, returnXml;

            string returnFID = "";


            // The token and user ID are placed into the XML body by plain string concatenation.
            String str1 = "<getmysyncfolder>" +
                             "<token>" + tokenString + "</token>" +
                             "<userid>" + userID + "</userid>" +
                             "</getmysyncfolder>";
            soapText = str1;

            returnXml = postData(
                SURL1.infoRelayURL + "/folder/getmysyncfolder/", soapText, false);
            // Status is found by searching for the exact tag text. Because the closing tag is
            // included, "<status>20</status>" is never mistaken for status 2.
            if (returnXml.IndexOf("<status>0</status>") != -1)
            {
                try
                {
                    XmlDocument doc = new XmlDocument();
                    // With no resolver, LoadXml does not fetch external DTDs or entities
                    // referenced by the response.
                    doc.XmlResolver = null;
                    doc.LoadXml(returnXml);

                    // Expects the document root to be getmysyncfolder with an id child. A
                    // different shape throws, is logged, and "" is returned.
                    returnFID = doc.SelectNodes("getmysyncfolder").Item(0).SelectNodes("id").Item(0).InnerText;
                }
                catch (Exception e1)
                {
                    logger.debugLog("ERROR", "getmysyncfolder: Invalid XML." + e1.Message);
                }
            }
            else
            {
                // An authentication failure is reported, and the token is cleared so later calls
                // must log in again.
                if (returnXml.IndexOf("<status>2</status>") != -1)//驗證不成功，不再Retry
                {
                    logger.debugLog("ERROR", "getMySyncFolderID: Invalid username / password.");
                    CallApiStatus2OP();
                    setToken("");//clear token

                    return "";
                }
                else if (returnXml.IndexOf("<status>20</status>") != -1)
                {
                    logger.debugLog("ERROR", "getMySyncFolderID: status 20");
                    CallApiStatusNeedResetPwd("20");
                    return "";
                }
                else if (returnXml.IndexOf("<status>22</status>") != -1)
                {
                    logger.debugLog("ERROR", "getMySyncFolderID: status 22");
                    CallApiStatusNeedResetPwd("22");
                    return "";
                }
            }

            // Any status other than 0, 2, 20 or 22 reaches here with returnFID still "".
            return returnFID;
        }



        #endregion
        #endregion

    }
}
