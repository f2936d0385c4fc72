/*
 * Holds the client's preferences that sit directly under the store root key, whose subkeys, named
 * after CurrentUser, hold the per-user classes' values; it also builds a WebProxy from the proxy
 * settings. CurrentUser links the two levels, because every per-user class builds its path from it
 * on each access. Paths go through RegKey, so keys are opened, and created if missing, under the
 * root that BaseReg.ClientRoot maps this prefix to. The login name and password are stored encoded
 * with this machine's PCID and decoded on read. Several values are cached in static fields after
 * their first non-empty read.
 */
using AldeRo.Preferences.User;
using Obsaza.Utility;
using Microsoft.Win32;
using System;
using System.Net;
using System.Windows.Forms;

namespace AldeRo.Preferences
{
    /// <summary>
    /// _RegStr here is a constant, non-empty root path, so RegKey never returns null in this class
    /// and root values can be read before any user signs in.
    /// </summary>
    public class Yostore : BaseReg
    {
        /// <summary>
        /// 登入帳號
        /// </summary>
        private static string _CurrentUser;

        private static string _servicePortalURL;

        private static string _serviceGatewayURL;

        #region Registry Path
        //私有变量 
        protected static string _RegStr = @"Software\ECAREME\OmniStore\YoStore\";
        private static string _PATH;
        private static string _Version;
        private static string _ComponentVersion;
        #endregion Registry Path

        #region Preference Keys
        /// <summary>
        /// Preference username
        /// </summary>
        private static string _USERID;
        /// <summary>
        /// Value names like this one are fixed; renaming one would leave the values already stored
        /// under the old name unread.
        /// </summary>
        private const string __USERID = "USERID";

        /// <summary>
        /// Preference remember password status
        /// </summary>
        private const string __REMIDPWD = "REMIDPWD";
        /// <summary>
        /// Other Script File Extension Type
        /// </summary>        
        private const string __Ext = "Ext";

        /// <summary>
        /// Preference user password
        /// </summary>
        private static string _USERPASSWORD;
        private const string __USERPASSWORD = "USERPASSWORD";

        /// <summary>
        /// username and password
        /// </summary>
        private static string _username;
        private static string _password;

        /// <summary>
        /// Preference SystemTrayStatus
        /// </summary>
        private const string __SystemTrayStatus = "SystemTrayStatus";

        /// <summary>
        /// Preference UploadSpeedInKbps
        /// </summary>
        private const string __UploadSpeedInKbps = "UploadSpeedInKbps";

        /// <summary>
        /// Preference user proxy connection status
        /// </summary>
        private const string __UseProxy = "UseProxy";

        /// <summary>
        /// Preference user proxy username 
        /// </summary>
        private const string __ProxyUID = "ProxyUID";


        /// <summary>
        /// Preference user proxy password
        /// </summary>
        private const string __ProxyPassword = "ProxyPassword";

        /// <summary>
        /// Preference user proxy url or ip
        /// </summary>
        private const string __ProxyUrl = "ProxyUrl";

        /// <summary>
        /// Preference user proxy port 
        /// </summary>
        private const string __ProxyPort = "ProxyPort";
        #endregion Preference Keys

        public class ProxySettings
        {
            public static bool isEnabled
            {
                get
                {
                    string useProxy = Yostore.UseProxy;
                    if (String.IsNullOrEmpty(useProxy))
                    {
                        return false;
                    }
                    // Only "A" and "Y" count as enabled, compared case-sensitively; "N", "y", ""
                    // or null give false.
                    if (useProxy == "A" || useProxy == "Y")
                    {
                        return true;
                    }
                    return false;
                }
            }

            /// <summary>
            /// A new WebProxy is built on every read; null means connect directly.
            /// </summary>
            public static WebProxy proxy
            {
                get
                {
                    WebProxy proxy = null;
                    string curSetting = Yostore.UseProxy;
                    switch (curSetting)
                    {
                        case "A":
                            int ProxyEnable = 0;
                            string ProxyServer = "";
                            // Opens the per-user Windows Internet Settings key, writable and
                            // created if missing, to read the system proxy switch and the system
                            // server list.
                            RegistryKey regKeyProxy = Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Windows\CurrentVersion\Internet Settings\");

                            try
                            {
                                // A missing ProxyEnable makes the int cast throw, and a missing
                                // ProxyServer makes Split throw; the catch below treats both as no
                                // proxy.
                                ProxyEnable = (int)regKeyProxy.GetValue("ProxyEnable");
                                ProxyServer = (string)regKeyProxy.GetValue("ProxyServer");
                                // 抓到的proxy第一項不是http的情況
                                string[] proxytmp = ProxyServer.Split(';');
                                // Uses the text after "http=" from the last entry that contains
                                // it: "http=proxy:8080;https=proxy:8443" gives "proxy:8080",
                                // because "https=" does not contain "http=". A list without such
                                // an entry, such as "proxy:8080", is used whole.
                                for (int proxyidx = 0; proxyidx < proxytmp.Length; proxyidx++)
                                {
                                    if (proxytmp[proxyidx].IndexOf("http=") >= 0)
                                    {
                                        ProxyServer = proxytmp[proxyidx].Substring(proxytmp[proxyidx].IndexOf("http=") + 5);
                                    }
                                }
                            }
                            catch
                            {
                                ProxyEnable = 0;
                                ProxyServer = "";
                            }
                            // ProxyEnable must be exactly 1; any other value, including a failed
                            // read, gives null.
                            if (ProxyEnable == 1)
                            {
                                // This is a process-wide ServicePointManager setting, so it stays
                                // off for other requests as well.
                                ServicePointManager.Expect100Continue = false; // 如果沒加的話，使用代理伺服器的上傳的功能會卡死
                                proxy = new WebProxy(ProxyServer);
                                // The proxy authenticates as the signed-in Windows user.
                                proxy.Credentials = CredentialCache.DefaultNetworkCredentials;
                            }
                            else
                            {
                                proxy = null;
                            }
                            break;
                        case "Y":
                            ServicePointManager.Expect100Continue = false; // 如果沒加的話，使用代理伺服器的上傳的功能會卡死
                            // Joins host and port as text with no validation; for example,
                            // ProxyUrl "proxyhost" and ProxyPort "3128" give an address ending in
                            // "proxyhost:3128/".
                            proxy = new WebProxy("http://" + ProxyUrl + ":" + ProxyPort + "/");
                            // Credentials are attached only when ProxyUID is non-empty; the
                            // password is passed exactly as stored.
                            if (!String.IsNullOrEmpty(ProxyUID))
                            {
                                ICredentials credentials = new NetworkCredential(ProxyUID, ProxyPassword);
                                proxy.Credentials = credentials;
                            }
                            break;
                        // Covers "N", null and any other value.
                        default:
                            proxy = null;
                            break;
                    }
                    return proxy;
                }
            }
        }

        #region Get/Set methods
        /// <summary>
        /// 目前使用者
        /// </summary>
        public static string CurrentUser
        {
            get
            {
                // Reads the registry only while the cache is empty, so changes made outside this
                // process after the first non-empty read are not seen.
                if (String.IsNullOrEmpty(_CurrentUser))
                {
                    _CurrentUser = getval(_RegStr, "CurrentUser");
                }
                return _CurrentUser;
            }
            set
            {
                // The cache is set first, and setval always writes because _RegStr is constant.
                // Every per-user path follows the new value on its next access, but static caches
                // in classes such as BackupSetting keep their earlier values.
                _CurrentUser = value;
                setval(_RegStr, "CurrentUser", value);
            }
        }

        public static string servicePortalURL
        {
            get
            {
                if (String.IsNullOrEmpty(_servicePortalURL))
                {
                    _servicePortalURL = (string)RegKey(_RegStr).GetValue("servicePortalURL", "https://sp.portal.example");
                    if (_servicePortalURL.StartsWith("http://"))
                    {
                        _servicePortalURL = _servicePortalURL.Replace("http://", "https://");
                    }
                }
                return _servicePortalURL;
            }
        }

        public static string serviceGatewayURL
        {
            get
            {
                if (String.IsNullOrEmpty(_serviceGatewayURL))
                {
                    _serviceGatewayURL = (string)RegKey(_RegStr).GetValue("serviceGatewayURL", "https://sp.portal.example");
                    if (_serviceGatewayURL.StartsWith("http://"))
                    {
                        _serviceGatewayURL = _serviceGatewayURL.Replace("http://", "https://");
                    }
                }
                return _serviceGatewayURL;
            }
            set
            {
                if (value.StartsWith("http://"))
                {
                    value = value.Replace("http://", "https://");
                }
                else if (value != "" && !value.StartsWith("https://"))
                {
                    value = "https://" + value;
                }
                _serviceGatewayURL = value;
                // The normalized value goes to both the cache and the registry, so the getter's
                // upgrade has nothing to change for values set here.
                RegKey(_RegStr).SetValue("serviceGatewayURL", value);
            }
        }

        /// <summary>
        /// the installation path on Windows client (Win32)
        /// </summary>
        public static string PATH
        {
            get
            {
                if (String.IsNullOrEmpty(_PATH))
                {
                    // Cached after the first non-empty read; a missing value stays null and is
                    // read again each time.
                    _PATH = (string)RegKey(_RegStr).GetValue("PATH");
                }
                return _PATH;
            }
        }

        /// <summary>
        /// run-time client version
        /// </summary>
        public static string Version
        {
            get
            {
                if (String.IsNullOrEmpty(_Version))
                {
                    _Version = (string)RegKey(_RegStr).GetValue("Version");
                }
                return _Version;
            }
        }

        public static string ComponentVersion
        {
            set
            {
                // Writes straight to the registry; this class offers no way to read the value
                // back.
                setval(_RegStr, "ComponentVersion", value);
            }
        }

        /// <summary>
        /// user's login ID. Read/Write Preference
        /// </summary>
        public static string USERID
        {
            get
            {
                if (String.IsNullOrEmpty(_USERID))
                {
                    // Holds the encoded form written by the username setter, not the plain login
                    // name; use username for that.
                    _USERID = (string)RegKey(_RegStr).GetValue(__USERID);
                }
                return _USERID;
            }
            set
            {
                _USERID = value;
                RegKey(_RegStr).SetValue(__USERID, value);
            }
        }

        /// <summary>
        /// remember user's login-password. Read/Write Preference
        /// </summary>
        public static string REMIDPWD
        {
            get
            {
                // Not cached, so each read shows the registry as it is at that moment.
                return getval(_RegStr, __REMIDPWD);
            }
            set
            {
                setval(_RegStr, __REMIDPWD, value);
            }
        }

        /// <summary>
        /// Other Script File Extension Type. Read/Write Preference
        /// </summary>
        public static string Ext
        {
            get
            {
                return getval(_RegStr, __Ext);
            }
            set
            {
                setval(_RegStr, __Ext, value);
            }
        }

        /// <summary>
        /// user's login password. RegistryGet only
        /// </summary>
        public static string USERPASSWORD
        {
            get
            {
                // The encoded password text as stored; the password property decodes it.
                if (String.IsNullOrEmpty(_USERPASSWORD))
                {
                    _USERPASSWORD = getval(_RegStr, __USERPASSWORD);
                }
                return _USERPASSWORD;
            }
            set
            {
                _USERPASSWORD = value;
                setval(_RegStr, __USERPASSWORD, value);
            }
        }

        /// <summary>
        /// user id
        /// </summary>
        public static string username
        {
            get
            {
                if (String.IsNullOrEmpty(_username))
                {
                    // RegistryDecode uses PCID2 for "Encrypt2:" values and PCID for all others. A
                    // failed decode returns "", which is not cached, so the next read decodes
                    // again.
                    _username = RegistryDecode(USERID);
                }
                return _username;
            }
            set
            {
                try
                {
                    SimpleEncrypt se = new SimpleEncrypt();
                    // Encrypts twice, first without a key and then with this machine's PCID, and
                    // adds the eight-character "Encrypt:" prefix. RegistryDecode strips that
                    // prefix and undoes both steps in reverse order, so the stored value decodes
                    // only with the same PCID.
                    USERID = "Encrypt:" + se.StringEncrypt(se.StringEncrypt(value), PCID);
                    // Updated only after the write succeeds; an exception is swallowed and leaves
                    // _username unchanged.
                    _username = value;
                }
                catch { }
            }
        }
        /// <summary>
        /// user password 
        /// </summary>
        public static string password
        {
            get
            {
                if (String.IsNullOrEmpty(_password))
                {
                    _password = RegistryDecode(USERPASSWORD);
                }
                return _password;
            }
            set
            {
                try
                {
                    SimpleEncrypt se = new SimpleEncrypt();
                    // Uses the same double encoding and "Encrypt:" prefix as username, stored
                    // through USERPASSWORD; it never writes the "Encrypt2:" form that
                    // RegistryDecode also accepts.
                    USERPASSWORD = "Encrypt:" + se.StringEncrypt(se.StringEncrypt(value), PCID);
                    _password = value;
                }
                catch { }
            }
        }

        /// <summary>
        /// Preference SystemTrayStatus
        /// </summary>
        public static string SystemTrayStatus
        {
            get
            {
                // Calls RegKey directly instead of getval, which behaves the same here because
                // _RegStr is never empty. A value stored as a non-string type makes the cast
                // throw.
                return (string)RegKey(_RegStr).GetValue(__SystemTrayStatus);
            }
            set
            {
                RegKey(_RegStr).SetValue(__SystemTrayStatus, value);
            }
        }

        /// <summary>
        /// Preference UploadSpeedInKbps
        /// </summary>
        public static string UploadSpeedInKbps
        {
            get
            {
                return (string)RegKey(_RegStr).GetValue(__UploadSpeedInKbps);
            }
            set
            {
                RegKey(_RegStr).SetValue(__UploadSpeedInKbps, value);
            }
        }

        /// <summary>
        /// Preference user proxy connection status
        /// N= no proxy, A= auto-sensor, Y= configure, but not be used yet.
        /// </summary>
        public static string UseProxy
        {
            get
            {
                // ProxySettings reads this fresh on every call, so a change takes effect on the
                // next proxy read.
                return (string)RegKey(_RegStr).GetValue(__UseProxy);
            }
            set
            {
                RegKey(_RegStr).SetValue(__UseProxy, value);
            }
        }

        /// <summary>
        /// Preference user proxy userID, for configure mode.
        /// </summary>
        public static string ProxyUID
        {
            get
            {
                return (string)RegKey(_RegStr).GetValue(__ProxyUID);
            }
            set
            {
                RegKey(_RegStr).SetValue(__ProxyUID, value);
            }
        }


        /// <summary>
        /// Preference user proxy password, for configure mode.
        /// </summary>
        public static string ProxyPassword
        {
            get
            {
                // Returned as stored and passed to NetworkCredential by ProxySettings.proxy when
                // ProxyUID is set.
                return (string)RegKey(_RegStr).GetValue(__ProxyPassword);
            }
            set
            {
                RegKey(_RegStr).SetValue(__ProxyPassword, value);
            }
        }

        /// <summary>
        /// Preference user proxy url or ip, for configure mode.
        /// </summary>
        public static string ProxyUrl
        {
            get
            {
                // ProxyUrl and ProxyPort are joined into a proxy address only in "Y" mode, and the
                // port stays text.
                return (string)RegKey(_RegStr).GetValue(__ProxyUrl);
            }
            set
            {
                RegKey(_RegStr).SetValue(__ProxyUrl, value);
            }
        }

        /// <summary>
        /// Preference user proxy port, for configure mode.
        /// </summary>
        public static string ProxyPort
        {
            get
            {
                return (string)RegKey(_RegStr).GetValue(__ProxyPort);
            }
            set
            {
                RegKey(_RegStr).SetValue(__ProxyPort, value);
            }
        }

        public static string NewPop
        {
            get
            {
                // This value and the ones after it sit under the store root, so every signed-in
                // user of this Windows account shares them.
                return getval(_RegStr, "NewPop"); ;
            }
            set
            {
                setval(_RegStr, "NewPop", value);
            }
        }
        /// <summary>
        /// false if PC 2.2.1  
        /// </summary>
        public static string PC221
        {
            get
            {
                return getval(_RegStr, "PC221"); ;
            }
            set
            {
                setval(_RegStr, "PC221", value);
            }
        }

        public static string SyncOnly
        {
            get
            {
                return getval(_RegStr, "SyncOnly");
            }
            set
            {
                setval(_RegStr, "SyncOnly", value);
            }
        }

        public static string PRODUCT_NAME
        {
            get
            {
                return getval(_RegStr, "PRODUCT_NAME");
            }
            set
            {
                setval(_RegStr, "PRODUCT_NAME", value);
            }
        }

        #endregion Get/Set methods
    }
}
