/*
 * Keeps the current user's rules as values named by the rule, with data "1" for sync and "0" for
 * plain backup, and removes them by that data.
 */
using System;

namespace AldeRo.Preferences.User
{
    public class BackupRule : BaseReg
    {
        protected static string _RegStr
        {
            get
            {
                if (!String.IsNullOrEmpty(Yostore.CurrentUser))
                {
                    return @"Software\ECAREME\OmniStore\YoStore\" + Yostore.CurrentUser + @"\BackupRule";
                }
                return null;
            }
        }
        public static void addSyncRule(string rule)
        {
            // Adding a rule that already exists overwrites its data, so each rule is either sync
            // or backup, whichever call came last.
            setval(_RegStr, rule, "1");
        }
        public static void addBackupRule(string rule)
        {
            setval(_RegStr, rule, "0");
        }

        /// <summary>
        /// 依備份排除規則型態刪除登錄檔中的規則
        /// </summary>
        /// <param name="type">
        /// 規則型態："1"為扣除參考檔案或同步檔案，"0"為扣除一般備份檔案
        /// </param>
        public static void clearRegistryRules(String type)
        {
            foreach (String name in RegKey(_RegStr).GetValueNames())
            {
                // Reads each value again by name and deletes only exact matches; for example, type
                // "1" leaves the "0" rules in place.
                if (getval(_RegStr, name) == type)
                {
                    RegKey(_RegStr).DeleteValue(name);
                }
            }
        }
    }
}
