/*
 * Holds the path of the current user's BackupSetting\BackupRule subkey, or null without a
 * CurrentUser, for getval and setval; it declares no settings of its own.
 */
using System;

namespace AldeRo.Preferences.User.BackupSettings
{
    public class BackupRule : BaseReg
    {
        protected static string _RegStr
        {
            get
            {
                if (!String.IsNullOrEmpty(Yostore.CurrentUser))
                {
                    return @"Software\ECAREME\OmniStore\YoStore\" + Yostore.CurrentUser + @"\BackupSetting\BackupRule";
                }
                return null;
            }
        }
    }
}
