using System;
using Microsoft.Win32;
using Obsaza.Utility;
using System.Runtime.CompilerServices;
using AldeRo.Preferences.User;
using System.Windows.Forms;

namespace AldeRo.Preferences
{
    /// <summary>
    /// Base for the registry-backed settings classes; all members are static, so the cached key and
    /// machine id are shared by every derived class.
    /// </summary>
    public abstract class BaseReg
    {
        protected static RegistryKey _regKeyAppRoot;
        private static string _PCID;
        /// <summary>
        /// The client's second machine id (PF.GetPC_ID2, the key webUpload takes for the same
        /// values), which the host sets: the client stores its logins as "Encrypt2:" under it.
        /// </summary>
        internal static string PCID2 = "";
        private static string _RegStr { get; set; }
        /// <summary>
        /// When _RegStr is non-empty the subkey under HKEY_CURRENT_USER is created or opened again
        /// on every read; otherwise the last key opened stays in use, which may be null.
        /// </summary>
        protected static RegistryKey regKeyAppRoot
        {
            get
            {
                if (!String.IsNullOrEmpty(_RegStr))
                {
                    _regKeyAppRoot = Registry.CurrentUser.CreateSubKey(_RegStr);
                }
                return _regKeyAppRoot;
            }
        }
        /// <summary>
        /// 取得所有機碼
        /// </summary>
        /// <returns></returns>
        public static String[] GetValueNames()
        {
            if (regKeyAppRoot != null)
            {
                return regKeyAppRoot.GetValueNames();
            }
            return null;
        }
        /// <summary>
        /// 取得機碼
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public static String GetValue(String key)
        {
            if (regKeyAppRoot != null)
            {
                return (String)regKeyAppRoot.GetValue(key);
            }
            return null;
        }
        /// <summary>
        /// 設定機碼
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        public static void SetValue(string key, string value)
        {
            if (regKeyAppRoot != null)
            {
                regKeyAppRoot.SetValue(key, value);
            }
        }
        /// <summary>
        /// 刪除機碼
        /// </summary>
        /// <param name="key"></param>
        public static void DeleteValue(string key)
        {
            if (regKeyAppRoot != null) 
            {
                regKeyAppRoot.DeleteValue(key);
            }
        }
        /// <summary>
        /// Machine id, computed once and reused as the key for the per-machine encryption of stored
        /// logins.
        /// </summary>
        public static string PCID
        {
            get
            {
                if (String.IsNullOrEmpty(_PCID))
                {
                    _PCID = GetPcId();
                }
                return _PCID;
            }
        }

        /// <summary>
        /// The subkey regStr under HKEY_CURRENT_USER, created when missing; null while regStr is
        /// empty. Static members are not virtual, so each derived class passes its own _RegStr.
        /// </summary>
        protected static RegistryKey RegKey(String regStr)
        {
            return String.IsNullOrEmpty(regStr) ? null : Registry.CurrentUser.CreateSubKey(ClientRoot(regStr));
        }
        /// <summary>
        /// The preferences are the values the client keeps under Software\OBSAZA (the signed-in
        /// user, the stored password, the portal and the per-user settings); the preference
        /// classes name that key ECAREME.
        /// </summary>
        internal static String ClientRoot(String regPath)
        {
            const string other = "software\\ecareme\\";
            if (regPath.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(other))
            {
                return "Software\\OBSAZA\\" + regPath.Substring(other.Length);
            }
            return regPath;
        }
        protected static String getval(String regStr, String key)
        {
            RegistryKey key_ = RegKey(regStr);
            if (key_ != null)
            {
                return (String)key_.GetValue(key);
            }
            return null;
        }
        protected static void setval(String regStr, string key, string value)
        {
            RegistryKey key_ = RegKey(regStr);
            if (key_ != null)
            {
                key_.SetValue(key, value);               
            }
        }
        /// <summary>
        /// Reverses the double encryption: strips the "Encrypt2:" prefix and decrypts with PCID2,
        /// or strips the "Encrypt:" prefix (8 chars) and decrypts with PCID, then decrypts again
        /// without a key.
        /// </summary>
        protected static String RegistryDecode(String value)
        {
            string re;
            try
            {
                // Values of 8 chars or fewer have no payload after the prefix, so they decode to
                // "".
                if (value.StartsWith("Encrypt2:"))
                {
                    SimpleEncrypt se = new SimpleEncrypt();
                    re = se.StringDecrypt(se.StringDecrypt(value.Substring("Encrypt2:".Length), PCID2));
                }
                else if (value.Length > 8)
                {
                    value = value.Substring("Encrypt:".Length);
                    SimpleEncrypt se = new SimpleEncrypt();
                    re = se.StringDecrypt(se.StringDecrypt(value, BaseReg.PCID));
                }
                else
                {
                    re = ""; // [DEBUG] 避免 skip 1 byte encryption Read String trigger exception
                }
                return re;
            }
            catch (Exception)
            {
                return "";
            }
        }
        /// <summary>
        /// Uses the PnP device id, or the processor id if that is empty, then fits it to exactly 16
        /// chars. Example: "ABCDEF" repeats to "ABCDEFABCDEFABCDEF" and is cut to
        /// "ABCDEFABCDEFABCD"; a longer id keeps only its last 16 chars.
        /// </summary>
        private static String GetPcId()
        {
            string id = WmiHandler.getPNPDeviceID();

            if (id.Length == 0)
            {
                id = WmiHandler.getProcessorId();
            }

            // An id that is still empty is returned as "", since the doubling loop would never end
            // on it.
            if (id.Length > 0)
            {
                if (id.Length > 16)
                    id = id.Substring(id.Length - 16, 16);
                else
                {
                    while (id.Length < 16)
                        id += id;

                    id = id.Substring(0, 16);
                }
            }
            return id;
        }
    }
}
