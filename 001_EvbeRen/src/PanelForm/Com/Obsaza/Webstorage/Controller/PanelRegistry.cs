using System;
using System.IO;
using System.Net;
using Microsoft.Win32;
using Obsaza.Utility;
using PanelForm.Com.Obsaza.CloudAPI;

namespace PanelForm.Com.Obsaza.Webstorage.Controller
{
    /// <summary>
    /// The panel's settings: values of HKCU Software\OBSAZA\OmniStore\YoStore (HKLM for the
    /// installed version). The user id, password and last token are kept encrypted with
    /// SimpleEncrypt. A missing value reads as "".
    /// </summary>
    class PanelRegistry
    {
        private const string RegPath = @"Software\OBSAZA\OmniStore\YoStore";
        private static PanelRegistry instance;

        public static PanelRegistry getInstance()
        {
            if (instance == null)
            {
                instance = new PanelRegistry();
            }
            return instance;
        }

        /// <summary>The folder of the program, without a closing separator.</summary>
        public string getProcessPath()
        {
            return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar, '\\');
        }

        public string getLocalMachineValue(string name)
        {
            try
            {
                RegistryKey key = Registry.LocalMachine.OpenSubKey(RegPath);
                return key == null ? "" : Convert.ToString(key.GetValue(name, ""));
            }
            catch
            {
                return "";
            }
        }

        public string getRegitryValue(string name)
        {
            RegistryKey key = Registry.CurrentUser.OpenSubKey(RegPath);
            return key == null ? "" : Convert.ToString(key.GetValue(name, ""));
        }

        public void setRegitryValue(string name, string value)
        {
            Registry.CurrentUser.CreateSubKey(RegPath).SetValue(name, value);
        }

        /// <summary>Keeps the version that the requests send in step with the installed one.</summary>
        public void CheckVersion()
        {
            ApiConfig.version = getLocalMachineValue("Version");
        }

        public string GetAUserPSize()
        {
            return getRegitryValue("AUserPSize");
        }

        public string GetAUserPFSize()
        {
            return getRegitryValue("AUserPFSize");
        }

        public string GetAUserPEDay()
        {
            return getRegitryValue("AUserPEDay");
        }

        /// <summary>The stored (encrypted) last token.</summary>
        public string GetLTINFOValue(string uid)
        {
            return getRegitryValue("LTINFO");
        }

        public string GetLTINFO(string uid)
        {
            return SimpleEncrypt.StringDecrypt(getRegitryValue("LTINFO"));
        }

        public void PutLTINFOValue(string value, string uid)
        {
            setRegitryValue("LTINFO", value);
        }

        /// <summary>Stores the token encrypted and returns the stored value.</summary>
        public string PutLTINFO(string token, string uid)
        {
            string value = SimpleEncrypt.StringEncrypt(token);
            setRegitryValue("LTINFO", value);
            return value;
        }

        public void PutUidPwd(string uid, string pwd)
        {
            setRegitryValue("CurrentUser", uid);
            setRegitryValue("USERID", SimpleEncrypt.StringEncrypt(uid));
            setRegitryValue("USERPASSWORD", SimpleEncrypt.StringEncrypt(pwd));
        }

        /// <summary>Makes the user's BigPackerSetting key, where the client keeps its big-packer jobs.</summary>
        public void PutBigpacker(string uid)
        {
            Registry.CurrentUser.CreateSubKey(RegPath + "\\" + uid + "\\BigPackerSetting").Close();
        }

        public string GetUid()
        {
            return SimpleEncrypt.StringDecrypt(getRegitryValue("USERID"));
        }

        public string GetPwd()
        {
            return SimpleEncrypt.StringDecrypt(getRegitryValue("USERPASSWORD"));
        }

        /// <summary>The system's proxy for the service portal, or null when it is reached directly.</summary>
        public WebProxy getAutoDetectProxyServer()
        {
            Uri target = new Uri("http://" + ApiConfig.serviceportal + "/");
            Uri proxy = WebRequest.GetSystemWebProxy().GetProxy(target);
            if (proxy == null || proxy == target)
            {
                return null;
            }
            WebProxy server = new WebProxy(proxy);
            server.UseDefaultCredentials = true;
            return server;
        }
    }
}
