/*
 * Holds the path of the current user's ProblemFiles\Backup subkey, or null without a CurrentUser;
 * it declares no values of its own.
 */
using System;

namespace AldeRo.Preferences.User.ProblemFiles
{
    public class Backup : BaseReg
    {
        protected static string _RegStr
        {
            get
            {
                if (!String.IsNullOrEmpty(Yostore.CurrentUser))
                {
                    return @"Software\ECAREME\OmniStore\YoStore\" + Yostore.CurrentUser + @"\ProblemFiles\Backup";
                }
                return null;
            }
        }
    }
}
