/*
 * Keeps the user's encoded last token, LTINFO, directly under the per-user key and decodes it on
 * demand through RegistryDecode, caching the plain text until LTINFO is set again.
 */
using System;

namespace AldeRo.Preferences
{
    public class UserID : BaseReg
    {
        private static string _LastTokenString;

        protected static string _RegStr
        {
            get
            {
                if (!String.IsNullOrEmpty(Yostore.CurrentUser))
                {
                    return @"Software\ECAREME\OmniStore\YoStore\" + Yostore.CurrentUser;
                }
                return null;
            }
        }

        #region LastToken
        public static string LTINFO
        {
            get
            {
                return getval(_RegStr, "LTINFO");
            }
            set
            {
                setval(_RegStr, "LTINFO", value);
                _LastTokenString = null; // for get_LastTokenString
            }
        }

        public static string LastTokenString
        {
            get
            {
                if (String.IsNullOrEmpty(_LastTokenString))
                {
                    // A missing LTINFO, a short value or a failed decode all give "". That result
                    // is not cached, so each read tries again until a value decodes.
                    _LastTokenString = RegistryDecode(LTINFO);
                }
                return _LastTokenString;
            }
        }
        #endregion LastToken
    }
}
