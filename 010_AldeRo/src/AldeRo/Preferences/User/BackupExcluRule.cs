/*
 * Stores backup exclusion rules for the current user as string values under the user's
 * BackupExcluRule subkey, one value per rule.
 */
using System;

namespace AldeRo.Preferences.User
{
    public class BackupExcluRule : BaseReg
    {
        protected static string _RegStr
        {
            get
            {
                if (!String.IsNullOrEmpty(Yostore.CurrentUser))
                {
                    return @"Software\ECAREME\OmniStore\YoStore\" + Yostore.CurrentUser + @"\BackupExcluRule";
                }
                return null;
            }
        }
        /// <summary>
        /// 將備份排除規則設定到登錄檔
        /// </summary>
        /// <param name="type">
        /// 規則型態："3"為路徑名稱、副檔名、檔案名稱比對，"2"為指定目錄
        /// </param>
        /// <param name="key">
        /// 規則字串
        /// </param>
        public static void setRegistryExcluRules(string type, string key)
        {
            // The rule string becomes the value name and the type becomes its data, so setting the
            // same rule again overwrites its type.
            setval(_RegStr, key, type);
        }

        public static void clearRegistryExcluRules()
        {
            // Needs a signed-in CurrentUser; without one, RegKey returns null and this line throws
            // NullReferenceException.
            foreach (String name in RegKey(_RegStr).GetValueNames())
            {
                RegKey(_RegStr).DeleteValue(name);
            }
        }
    }
}
