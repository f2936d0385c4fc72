/*
 * Holds the path of the user's Normal sync-rule subkey under BackupSetting; the path is rebuilt
 * from CurrentUser on each access and is null while no user is set.
 */
using System;

namespace AldeRo.Preferences.User.BackupSettings.SyncRule
{
    public class Normal : BaseReg
    {
        protected static string _RegStr
        {
            get
            {
                if (!String.IsNullOrEmpty(Yostore.CurrentUser))
                {
                    return @"Software\ECAREME\OmniStore\YoStore\" + Yostore.CurrentUser + @"\BackupSetting\SyncRule\Normal";
                }
                return null;
            }
        }
    }
}
