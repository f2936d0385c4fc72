/*
 * Stores and reads string values in two INI files in the current working directory through the
 * Win32 profile-string calls: socket settings under a fixed section, and the wake information that
 * Wow_Enable records.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.IO;

namespace LibraryWow
{
    class IniHelper
    {
        [DllImport("kernel32")]
        static extern int WritePrivateProfileString(string section, string key,
            string val, string filePath);    

        [DllImport("kernel32")]
        static extern int GetPrivateProfileString(string section, string key,
           string def, StringBuilder retVal, int size, string filePath);

        private const string SECTION = "Socket Info";
        private const string INI_NAME = "IntelSocketConfig.ini";

        public static void writeSocketConfig(string key, string value)
        {

            // The path follows the current working directory, not the executable's folder, so
            // launching from another directory reads and writes a different file.
            String curPath = Directory.GetCurrentDirectory();
            String socketConfigPath = curPath + "\\" + INI_NAME;
            WritePrivateProfileString(SECTION, key, value, socketConfigPath);        
        }

        public static void writeWakeInfo(string key, string value)
        {
            String curPath = Directory.GetCurrentDirectory();
            String filename = curPath + "\\" + "IntelWakeInfo.ini";
            WritePrivateProfileString("IntelWakeInfo", key, value, filename);
        }

        public static void getSocketConfig(string key, out string value)
        {
            String curPath = Directory.GetCurrentDirectory();
            String socketConfigPath = curPath + "\\" + INI_NAME;
            StringBuilder temp = new StringBuilder(1024);
            // A missing key or file yields the empty default, and values longer than 1023
            // characters are cut to fit the 1024-character buffer.
            GetPrivateProfileString(SECTION, key, "", temp, 1024, socketConfigPath);
            value = temp.ToString();
        }
    }
}
