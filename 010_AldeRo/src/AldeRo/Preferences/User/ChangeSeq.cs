/*
 * Stores one per-user value, MySyncFolder, under the user's ChangeSeq subkey with no caching.
 * Reads give null and writes are dropped while no CurrentUser is set.
 */
using System;

namespace AldeRo.Preferences.User
{
    public class ChangeSeq : BaseReg
    {
        protected static string _RegStr
        {
            get
            {
                if (!String.IsNullOrEmpty(Yostore.CurrentUser))
                {
                    return @"Software\ECAREME\OmniStore\YoStore\" + Yostore.CurrentUser + @"\ChangeSeq";
                }
                return null;
            }
        }

        public static string MySyncFolder
        {
            get
            {
                return getval(_RegStr, "MySyncFolder");
            }
            set
            {
                setval(_RegStr, "MySyncFolder", value);
            }
        }
    }
}
