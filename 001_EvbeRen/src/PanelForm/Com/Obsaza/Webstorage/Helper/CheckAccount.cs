/*
 * Detects whether credentials stored in the registry changed since the last check by caching the
 * last raw values seen in static fields. checkIdAndPwd compares both values and refreshes
 * PanelConfig through PanelRegistry for whichever one changed. It returns true if either changed.
 * checkLTINFO only compares a value from the caller and stores nothing.
 */
using System;
using PanelForm.Com.Obsaza.Webstorage.Model;
using Microsoft.Win32;
using System.Windows.Forms;
using PanelForm.Com.Obsaza.Webstorage.Controller;

namespace PanelForm.Com.Obsaza.Webstorage.Helper
{
    class CheckAccount
    {
        static String regUid = "";
        static String regPwd = "";
        static String LTINFO = "";

        public static Boolean checkIdAndPwd()
        {
            Boolean AccountChange = false;
            Boolean PwdChange = false;

            String NowUid = PanelRegistry.getInstance().getRegitryValue("USERID");
            if (regUid != NowUid)
            {
                regUid = NowUid;
                PanelConfig.Userid = PanelRegistry.getInstance().GetUid();
                AccountChange = true;
            }

            String NowPwd = PanelRegistry.getInstance().getRegitryValue("USERPASSWORD");
            if (regPwd != NowPwd)
            {
                regPwd = NowPwd;
                PanelConfig.Pwd = PanelRegistry.getInstance().GetPwd();
                PwdChange = true;
            }

            // Both comparisons run before this return, so the cached id and password stay current
            // even when only one of them changed.
            if (!AccountChange)
            {
                return PwdChange;
            }
            return true;
        }

        public static Boolean checkLTINFO(String lt)
        {
            Boolean LTINFOChange = false;

            String NowPwd = PanelRegistry.getInstance().getRegitryValue("LTINFO");
            if (lt != NowPwd)
            {
                LTINFOChange = true;
            }

            return LTINFOChange;
        }
    }
}
