/*
 * Holds process-wide settings as public static fields, so all code shares one copy of each value
 * with no locking. rootPath, uid, sid and version start null; the others start with a fixed value,
 * an empty string, or "0" for parentID.
 */
using System;

namespace PanelForm.Com.Obsaza.CloudAPI
{
    public class ApiConfig
    {
        public static string rootPath;

        public static string approxy = "https://approxy.cloudspace.example/api/";
        public static string serviceportal = "sp.cloudportal.example";
        public static string ServiceGateway = "";

        public static string Token = "";
        public static string InfoRelay = "";
        public static string WebRelay = "";
        public static string SearchServer = "";

        public static String uid;
        public static String sid;

        public static String version;
        public static String Package = "";
        public static string parentID = "0";
    }


}
