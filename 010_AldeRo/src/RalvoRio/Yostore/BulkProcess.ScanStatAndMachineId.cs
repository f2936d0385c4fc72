/*
 * Keeps per-user client state in the current user's registry (a counter, a status string and a
 * tooltip message) and runs a serialized scan of the main sync folder and every special folder. It
 * also reads machine identity values through WMI and builds the HMAC-SHA1 authorization string for
 * web service calls. scanSyncFolders first looks up any missing folder ID and records its change
 * sequence, then scans each folder and stamps status and times in the registry. Each of the five
 * WMI readers returns "unknow" when anything throws. The rest declares the enums and result
 * structs used by download and upload code, plus OverBulkProcessData, which carries state across
 * calls.
 */
using System;
using System.Security.Cryptography;
using System.Text;
using System.Net;
using System.IO;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using Obsaza.Utility;
using System.Management;
using System.Globalization;
using System.Web;

namespace RalvoRio.Yostore 
{
    partial class BulkProcess
    {
        //設定 B64FnameCheck
        private void setB64FnameCheck()
        {
            // Private mode counts under its own value name, so the two modes keep separate
            // counters.
            string kName = "B64FCheck";
            if (isPrivate)
            {
                kName = "B64FCheckP";
            }

            if (!string.IsNullOrEmpty(userID))
            {
                try
                {
                    int kvalue = 0;
                    Microsoft.Win32.RegistryKey TMP_REG1 = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
                    // GetValue falls back to 0 when the name is absent, so the first call stores
                    // 1. A value stored as another type makes the cast throw, which is logged and
                    // leaves the counter unchanged.
                    kvalue = (int)TMP_REG1.GetValue(kName, 0);
                    kvalue++;
                    TMP_REG1.SetValue(kName, kvalue);
                    TMP_REG1.Close();
                    logger.debugLog("INFO", "setB64FnameCheck SET  = " + Convert.ToString(kvalue));
                }
                catch (Exception ex)
                {
                    logger.debugLog("ERROR", "setB64FnameCheck error, message = " + ex.Message + ", stack trace = " + ex.StackTrace);
                }
            }
            else
            {
                logger.debugLog("ERROR", "setB64FnameCheck error, userID is Null");
            }
        }

        private void setGetStat(string status)
        {

            // With an empty userID nothing is written and, unlike setB64FnameCheck, nothing is
            // logged.
            if (!string.IsNullOrEmpty(userID))
            { 
                try
                {
                    // Writes under the user's BackupSetting subkey, a different key from the one
                    // that holds the counter above.
                    Microsoft.Win32.RegistryKey TMP_REG1 = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID+ @"\BackupSetting"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
                    TMP_REG1.SetValue("GetStat", status);
                    TMP_REG1.Close();
                }
                catch (Exception ex)
                {
                    logger.debugLog("ERROR", "setGetStat error, message = " + ex.Message + ", stack trace = " + ex.StackTrace);
                }
            }
        }

        //設定 Tool tip 文字
        private void setToolTip(string msg)
        {
            try
            {
                Microsoft.Win32.RegistryKey TMP_REG1 = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
                // Left open: under Mono closing it also closes the handle on the same key that a
                // download holds while it sets this tooltip, and the download then fails.
                TMP_REG1.SetValue("Smsg", msg);
            }
            catch (Exception ex)
            {
                logger.debugLog("ERROR", "setToolTip error, message = " + ex.Message + ", stack trace = " + ex.StackTrace);
            }
        }

        //掃描 sync folder
        protected static object locker1 = new object();

        /// <summary>
        /// Holds the static locker1 for the whole run, so scans from every instance of the class
        /// run one at a time. SyncScanStatus is "1" while scanning and is set back to "0" at the
        /// end, followed by both the LastSyncScanTime and LastSyncTime stamps. Passing true first
        /// removes the problem-file records of the sync_scan_local kind.
        /// </summary>
        public void scanSyncFolders(bool clearRegProblemFiles)
        {
            logger.debugLog("INFO", "scanSyncFolders start !!");

            lock (locker1)
            {
                setStatus("SyncScanStatus", "1");

                if (clearRegProblemFiles)
                {
                    this.deleteProblemFiles(ProblemFilesType.sync_scan_local);
                }

                // The main folder is skipped when either its name or its path is empty. A
                // configured path that does not exist only raises the bubble message, with the
                // path put in place of %value%.
                if (!String.IsNullOrEmpty(mainSyncFolder) && !String.IsNullOrEmpty(mainSyncFolderPath))
                {
                    if (!Directory.Exists(mainSyncFolderPath))
                    {
                        logger.debugLog("INFO", "Folder not found mainSyncFolderPath:" + mainSyncFolderPath);
                        logger.debugLog("INFO", "Folder not found mainSyncFolder:" + mainSyncFolder);

                        sendBubbleMessage(MSG6.Replace("%value%", mainSyncFolderPath));
                    }
                    else
                    {
                        logger.debugLog("INFO", "Scan a folder start:" + mainSyncFolderPath);


                        // An empty ID is looked up first. setChangeSeq runs only when the answer
                        // is numeric; otherwise the scan below goes ahead with the empty ID.
                        if (mainSyncFolderID == "")
                        {
                            logger.debugLog("INFO", "mainSyncFolderID = null");
                            string tmpcIDs = getMySyncFolderID();
                            logger.debugLog("INFO", "get mainSyncFolderID = " + tmpcIDs);
                            if (IsNumeric(tmpcIDs))
                            {
                                this.mainSyncFolderID = tmpcIDs;

                                this.setChangeSeq(this.mainSyncFolderID, this.mainSyncFolder);
                            }
                        }

                        // Where special folders pass their privilege, user ID, file size limit and
                        // extension entries, the main folder passes "FF", userID, 0 and an empty
                        // string. It also passes false in the last position, where special folders
                        // pass true.
                        scanAFolder(mainSyncFolderPath,
                            mainSyncFolderID,
                            false,
                            false,
                            "FF",
                            userID,
                            0,
                            "",
                            false);

                        logger.debugLog("INFO", "Scan a folder complete:" + mainSyncFolderPath);
                    }
                }

                // The special folder lists are parallel arrays indexed by the same i, up to
                // specialFolderListCount.
                var _specificSyncFolders = specialFolderListCount;
                for (int i = 0; i < _specificSyncFolders; i++)
                {

                    logger.debugLog("INFO", "Scan a special folder start:" + specialFolderLocalPathList[i]);

                    if (specialFolderIDList[i] == "")
                    {
                        string tmp = this.getCurrentFolderID(this.specialFolderDisplayList[i], "-5", false, this.specialFolderUserIDList[i]);

                        // A "NETWORK_ERROR" or non-numeric reply leaves the ID empty. The numeric
                        // check below then skips that folder for this run, and the lookup is tried
                        // again on the next scan.
                        if (tmp != "NETWORK_ERROR" && IsNumeric(tmp))
                        {
                            this.specialFolderIDList[i] = tmp;
                            logger.debugLog("INFO", "Get special sync folder id:" + this.specialFolderDisplayList[i] + ", setChangeSeq !");
                            this.setChangeSeq(this.specialFolderIDList[i], this.specialFolderDisplayList[i]);
                        }
                    }

                    if (IsNumeric(specialFolderIDList[i]))
                    {
                        this.scanAFolder(specialFolderLocalPathList[i],
                            specialFolderIDList[i],
                            false,
                            false,
                            specialFolderPrivilegeList[i],
                            specialFolderUserIDList[i],
                            specialFolderFileSizeLimitList[i],
                            specialFolderExtList[i],
                            true);

                        logger.debugLog("INFO", "Scan a folder complete:" + specialFolderLocalPathList[i]);
                    }
                    else
                    {
                        logger.debugLog("INFO", "Scan a folder not complete,ID null:" + specialFolderLocalPathList[i]);
                    }
                }

                setStatus("SyncScanStatus", "0");
                setLastProcessingTime("LastSyncScanTime");

                setLastProcessingTime("LastSyncTime");

            }

        }

        private enum ProblemFilesType
        {
            sync_scan_local,
            sync_from_server,
            backup
        }

        //取得電腦製造商
        protected static object locker3 = new object();
        private string GetManufacturer()
        {
            try
            {
                // Queries every Win32_ComputerSystem instance and keeps the value of the last one.
                // No instance gives an empty string, while any exception, including a null
                // property value, gives "unknow".
                string manufacturer = "";

                if (manufacturer == "")
                {
                    System.Management.ManagementClass mc = new System.Management.ManagementClass("Win32_ComputerSystem");

                    foreach (ManagementObject mo in mc.GetInstances())
                    {
                        manufacturer = mo.Properties["Manufacturer"].Value.ToString();
                    }

                }

                return manufacturer;
            }
            catch
            {
                return "unknow";
            }
        }

        //取得電腦型號
        private string GetProductName()
        {
            try
            {
                // Same query and fallbacks as GetManufacturer, reading Model instead.
                string pName = "";

                if (pName == "")
                {
                    System.Management.ManagementClass mc = new System.Management.ManagementClass("Win32_ComputerSystem");

                    foreach (ManagementObject mo in mc.GetInstances())
                    {
                        pName = mo.Properties["Model"].Value.ToString();
                    }

                }

                return pName;
            }
            catch
            {
                return "unknow";
            }


        }

        //取得網卡 MAC
        private string GetMacAddress()
        {
            try
            {
                string macAdd = "";
                string tmpA;

                ManagementClass mClass1 = new ManagementClass("Win32_NetworkAdapter");

                foreach (ManagementObject mo in mClass1.GetInstances())
                {
                    tmpA = mo.Properties["Description"].Value.ToString();
                    // IndexOf > 0 requires the text to appear after the first character, so a
                    // description beginning with "Ethernet" does not match. The first matching
                    // adapter wins and its address loses its colons, e.g. "AA:BB:CC" becomes
                    // "AABBCC"; with no match the result is an empty string.
                    if (tmpA.IndexOf("10/100") > 0 || tmpA.IndexOf("Ethernet") > 0)
                    {
                        macAdd = mo.Properties["MACAddress"].Value.ToString();
                        macAdd = macAdd.Replace(":", "");
                        break;
                    }
                }

                return macAdd;
            }
            catch
            {
                return "unknow";
            }
        }

        //取得電腦序號(S/N)
        private string GetMachineID()
        {
            try
            {
                // Reads IdentifyingNumber from Win32_ComputerSystemProduct and keeps the last
                // instance's value; a failure gives "unknow".
                string msId = "";

                ManagementClass mClass1 = new System.Management.ManagementClass("Win32_ComputerSystemProduct");

                foreach (ManagementObject mo in mClass1.GetInstances())
                {
                    msId = mo.Properties["IdentifyingNumber"].Value.ToString();

                }

                return msId;
            }
            catch
            {
                return "unknow";
            }
        }

        //取得主機板的ID(UUID)
        private string GetUUID()
        {
            try
            {
                string uuid = "";

                ManagementClass mClass1 = new System.Management.ManagementClass("Win32_ComputerSystemProduct");

                foreach (ManagementObject mo in mClass1.GetInstances())
                {
                    uuid = mo.Properties["UUID"].Value.ToString();
                }

                string[] tmStr = null;
                int i = 0, e = 0;

                // Reverses the two-character pairs in every dash-separated group except the last,
                // which is copied as is. Example: "00112233-4455-6677-8899-AABBCCDDEEFF" becomes
                // "33221100-5544-7766-9988-AABBCCDDEEFF". A group of odd length loses its first
                // character, and a value with no dash comes back unchanged.
                tmStr = uuid.Split('-');

                uuid = "";

                for (e = 0; e <= tmStr.Length - 2; e++)
                {
                    for (i = 1; i <= tmStr[e].Length / 2; i++)
                    {
                        uuid += tmStr[e].Substring(tmStr[e].Length - i * 2, 2);
                    }

                    uuid = uuid + "-";
                }

                uuid += tmStr[tmStr.Length - 1];
                return uuid;
            }
            catch
            {
                return "unknow";
            }

        }


        //取得某資料夾路經所屬的 UserId
        private string GetspecialFolderUerId(string folderPath)
        {

            // Starts from the account's own userID and tests every special folder path as a
            // case-insensitive prefix under the current culture. When several match, the last in
            // list order wins, and an entry that throws is skipped. Example: "C:\Sync\a.txt"
            // matches an entry "c:\sync".
            string tmpUserID = userID;

            var _specificSyncFolders = specialFolderListCount;
            for (int i = 0; i < _specificSyncFolders; i++)
            {
                try
                {
                    if (folderPath.ToLower(CultureInfo.CurrentCulture).StartsWith(specialFolderLocalPathList[i].ToLower(CultureInfo.CurrentCulture)))
                    {
                        tmpUserID = specialFolderUserIDList[i];
                    }
                }
                catch { }
            }

            return tmpUserID;
        }




        /// <summary>
        /// 組合Authorize字串，供所有需要認證的WS使用
        /// </summary>
        /// <returns></returns>
        public string makeAuthorizeString()
        {
            string sigMethod = "HMAC-SHA1";
            string timestamp = System.Convert.ToString(GetTimestamp(System.DateTime.Now));
            // The nonce reuses the timestamp, so both carry the same millisecond count.
            string nonce = timestamp;
            StringBuilder sb = new StringBuilder();
            // The signed base string lists its fields in name order (nonce, signature_method,
            // timestamp). The header below lists them in a different order.
            sb.Append("nonce=")
                .Append(nonce).Append("&")
                .Append("signature_method=")
                .Append(sigMethod).Append("&")
                .Append("timestamp=")
                .Append(timestamp);
            // The whole base string is URL-encoded before signing, e.g.
            // "nonce=1&signature_method=HMAC-SHA1&timestamp=1" becomes
            // "nonce%3D1%26signature_method%3DHMAC-SHA1%26timestamp%3D1".
            string signature = doHMacSH1(UrlEncodeUpperCase(sb.ToString()), stringProgKey);
            StringBuilder authorization = new StringBuilder();
            // Each value is wrapped in double quotes and the pairs are joined by commas, with no
            // spaces, in the form
            // signature_method="HMAC-SHA1",timestamp="…",nonce="…",signature="…".
            authorization.Append("signature_method=\"").Append(sigMethod).Append("\",")
                .Append("timestamp=\"").Append(timestamp).Append("\",")
                .Append("nonce=\"").Append(nonce).Append("\",")
                .Append("signature=\"").Append(signature).Append("\"");
            return authorization.ToString();
        }

        /// <summary>
        /// 取得時間戳
        /// </summary>
        /// <param name="now"></param>
        /// <returns></returns>
        public static double GetTimestamp(DateTime now)
        {
            double utcdiff = (TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now).TotalHours);
            DateTime start = new DateTime(1970, 1, 1);
            // Counts milliseconds from 1970-01-01 to now, taking now's clock value as is with no
            // time zone conversion. For example, 1970-01-01 00:00:01 gives 1000. The whole number
            // is returned as a double.
            return Convert.ToInt64((now.Subtract(start).TotalMilliseconds));
        }
        /// <summary>
        /// hmac-sha1
        /// 簽章計算
        /// </summary>
        /// <param name="input"></param>
        /// <param name="key"></param>
        /// <returns></returns>
        public static string doHMacSH1(string input, string key)
        {
            string outputString = "";
            UTF8Encoding encoding = new System.Text.UTF8Encoding();
            using (System.Security.Cryptography.HMACSHA1 hmac = new System.Security.Cryptography.HMACSHA1(encoding.GetBytes(key)))
            {
                // Key and input are both UTF-8 encoded. The 20-byte SHA-1 digest becomes a
                // 28-character Base64 string ending in "=". URL encoding then turns "=", "+" and
                // "/" into "%3D", "%2B" and "%2F", so the signature holds no bare quote, comma or
                // equals sign.
                outputString = UrlEncodeUpperCase(System.Convert.ToBase64String(hmac.ComputeHash(encoding.GetBytes(input))));
            }
            return outputString;

        }
        /// <summary>
        /// 將字母轉為大寫
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static string UrlEncodeUpperCase(string value)
        {
            // HttpUtility.UrlEncode writes hex escapes in lower case and a space as "+"; the regex
            // upper-cases only the escapes. Example: "a=b c" becomes "a%3db+c" and then "a%3Db+c".
            value = HttpUtility.UrlEncode(value);
            var reg = new Regex(@"(%[0-9a-f][0-9a-f])", RegexOptions.IgnoreCase);
            return reg.Replace(value, (match) => match.ToString().ToUpper());
        }




        #region

        protected static object lockerBigPacker = new object();
        protected static object lockerCalendar = new object();
        protected static object lockerBookmark = new object();
        protected static object lockerCollaboration = new object();
        protected static object lockerTeam = new object();

        protected static object lockerBackupNow = new object();
        private static object lockerProjectSpace = new object();


        internal class TrustAllCertificatePolicy : System.Net.ICertificatePolicy
        {
            public TrustAllCertificatePolicy()
            {

            }

            public bool CheckValidationResult(ServicePoint sp,
                                         System.Security.Cryptography.X509Certificates.X509Certificate cert, WebRequest req, int problem)
            {
                // Accepts a certificate only when the reported problem code is 0; any nonzero code
                // rejects it.
                return problem == 0;
            }
        }

        #endregion

        private struct PrivilegeRight
        {
            public bool CanWrite;
            public bool CanRead;
            public bool CanCreate;
            public bool CanDelete;
            public bool CanWriteT;
            public bool CanReadT;
            public bool CanCreateT;
            public bool CanDeleteT;

            /// <summary>
            /// The AllTrue argument is not read: this constructor sets all eight flags true
            /// whatever is passed, while the parameterless default leaves all of them false.
            /// </summary>
            public PrivilegeRight(bool AllTrue)
            {
                CanWrite = true;
                CanRead = true;
                CanCreate = true;
                CanDelete = true;
                CanWriteT = true;
                CanReadT = true;
                CanCreateT = true;
                CanDeleteT = true;
            }
        }

        /// <summary>
        /// Members are single bits meant to be combined, and the grouped members are sums of them.
        /// For example, SHCNE_DISKEVENTS 145439 is RENAMEITEM, CREATE, DELETE, MKDIR, RMDIR,
        /// ATTRIBUTES, UPDATEDIR, UPDATEITEM and RENAMEFOLDER together. SHCNE_ALLEVENTS is
        /// Int32.MaxValue, every bit but the sign.
        /// </summary>
        public enum HChangeNotifyEventID
        {
            SHCNE_RENAMEITEM = 1,
            SHCNE_CREATE = 2,
            SHCNE_DELETE = 4,
            SHCNE_MKDIR = 8,
            SHCNE_RMDIR = 16,
            SHCNE_MEDIAINSERTED = 32,
            SHCNE_MEDIAREMOVED = 64,
            SHCNE_DRIVEREMOVED = 128,
            SHCNE_DRIVEADD = 256,
            SHCNE_NETSHARE = 512,
            SHCNE_NETUNSHARE = 1024,
            SHCNE_ATTRIBUTES = 2048,
            SHCNE_UPDATEDIR = 4096,
            SHCNE_UPDATEITEM = 8192,
            SHCNE_SERVERDISCONNECT = 16384,
            SHCNE_UPDATEIMAGE = 32768,
            SHCNE_DRIVEADDGUI = 65536,
            SHCNE_RENAMEFOLDER = 131072,
            SHCNE_FREESPACE = 262144,
            SHCNE_EXTENDED_EVENT = 67108864,
            SHCNE_ASSOCCHANGED = 134217728,
            SHCNE_DISKEVENTS = 145439,
            SHCNE_GLOBALEVENTS = 201687520,
            SHCNE_ALLEVENTS = 2147483647
        }

        public struct downloadFileFromWeb_Return
        {
            public long receibeByte;
            public downloadFile_status status;
            public string wr_err;
        }

        public struct downloadFile_Return
        {
            public bool download_OK;
            public downloadFile_status status;
        }

        /// <summary>
        /// Shares most member names with download_F_status below, but retry_max, net_error and
        /// wr_error carry different numbers in the two enums. Casting a value from one enum to the
        /// other by its number therefore changes its meaning for those members.
        /// </summary>
        public enum downloadFile_status
        {
            download_ok = 0,
            retry_max = -500,
            unknown_Err = -999,
            no_token = -2,
            PathTooLong = -30,
            CopyTempFileToPathFail = -31,
            size_not_match = -3,
            tempsize_not_match = -4,
            op_stop_by_user = -1,
            net_error = -900,
            wr_error = -777,
            wr_error_package_download_deny = -1900,
            wr_error_privacy_concerned_download_deny = -246,
            wr_error_virus_download_deny = -550,
            wr_error_privacy_download_deny = -551
        }

        public struct download_F_Return
        {
            public download_F_status status;
            public bool FileSyncStausAllOK;
            public bool FolderSyncStausAllOK;
            public int Count_FileError;
            public string ErrorMessage;
        }

        public enum download_F_status
        {
            download_ok = 0,
            op_stop_by_user = -1,
            no_token = -2,
            size_not_match = -3,
            tempsize_not_match = -4,
            op_stop_drop_Sync_From_Server = -5,
            retry_max = -6,
            PathTooLong = -30,
            CopyTempFileToPathFail = -31,
            wr_error = -901,
            wr_error_privacy_concerned_download_deny = -246,
            wr_error_virus_download_deny = -550,
            wr_error_privacy_download_deny = -551,
            wr_error_package_download_deny = -1900,
            net_error = -998,
            unknown_Err = -999
        }

        public struct uploadFile_Return
        {
            public int Status;
            public bool UpoadOK;
        }
	}

    class OverBulkProcessData
    {
        public long EventInOffLine = 0;
        public bool getAllChangeSeq999ERR = false;

        public LastCommandOP inlastCommand;
        /// <summary>
        /// The getter creates a LastCommandOP on first read, even after null was set, so reads
        /// through it never give null. isLastCommand_Null checks the field directly and so can tell
        /// whether one exists without creating it.
        /// </summary>
        public LastCommandOP LastCommand
        {
            get
            {
                if (inlastCommand == null)
                {
                    inlastCommand = new LastCommandOP();
                }
                return inlastCommand;
            }
            set
            {
                inlastCommand = value;
            }
        }

        public bool isLastCommand_Null()
        {
            return (inlastCommand == null);
        }

        public Obsaza.Utility.ApiLimiter API_Limit;

        /// <summary>
        /// Each instance gets its own ApiLimiter when it is constructed.
        /// </summary>
        public OverBulkProcessData()
        {
            EventInOffLine = 0;
            getAllChangeSeq999ERR = false;
            if (API_Limit == null)
            {
                API_Limit = new Obsaza.Utility.ApiLimiter();
            }
        }

    }
}
