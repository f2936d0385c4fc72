/*
 * Opens an exclusion-rule key under the user's BackupSetting key, creating it if missing, without
 * going through ClientRoot. It stores the key in BaseReg's shared _regKeyAppRoot, which BaseReg's
 * accessor also returns.
 */
using System;

namespace AldeRo.Preferences.User.BackupSettings
{
    public class BackupExcluRule : BaseReg
    {
        private static Microsoft.Win32.RegistryKey regKeyAppRoot
        {
            get
            {
                if (!String.IsNullOrEmpty(Yostore.CurrentUser))
                {
                    _regKeyAppRoot = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\ECAREME\OmniStore\YoStore\" + Yostore.CurrentUser + @"\BackupSetting\BackupExcluRule");
                }
                return _regKeyAppRoot;
            }
        }


    }
}
