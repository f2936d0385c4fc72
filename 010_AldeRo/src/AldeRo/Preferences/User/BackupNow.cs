/*
 * Removes every value under the current user's BackupNow subkey; this class itself never adds any.
 */
using System;

namespace AldeRo.Preferences.User
{
    public class BackupNow : BaseReg
    {
        protected static string _RegStr
        {
            get
            {
                if (!String.IsNullOrEmpty(Yostore.CurrentUser))
                {
                    return @"Software\ECAREME\OmniStore\YoStore\" + Yostore.CurrentUser + @"\BackupNow";
                }
                return null;
            }
        }

        /// <summary>
        /// 清除全部純量集合內的所有元素
        /// </summary>
        public static void clearAllItems()
        {
            // The names are read once before deleting, and each delete opens the key again. With
            // no CurrentUser, RegKey returns null and this line throws.
            String[] listValue = RegKey(_RegStr).GetValueNames();
            foreach (String value in listValue)
            {
                RegKey(_RegStr).DeleteValue(value);
            }
        }
    }
}
