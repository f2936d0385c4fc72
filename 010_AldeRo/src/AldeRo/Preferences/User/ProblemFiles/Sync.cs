/*
 * Holds the path of the current user's ProblemFiles\Sync subkey, or null without a CurrentUser; it
 * declares no values of its own.
 */
using System;

namespace AldeRo.Preferences.User.ProblemFiles
{
    public class Sync : BaseReg
    {
        protected static string _RegStr
        {
            get
            {
                if (!String.IsNullOrEmpty(Yostore.CurrentUser))
                {
                    return @"Software\ECAREME\OmniStore\YoStore\" + Yostore.CurrentUser + @"\ProblemFiles\Sync";
                }
                return null;
            }
        }
    }
}
