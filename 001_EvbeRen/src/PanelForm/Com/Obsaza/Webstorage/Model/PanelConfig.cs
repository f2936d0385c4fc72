/*
 * Keeps panel-wide state in static members: credentials, an encoded token, the language, the
 * wording table, and fixed paths and service addresses. Setting Wording also rebuilds languageXml,
 * an XML copy of the table tagged with the current Lang, so Lang has to be set first for the tag
 * to be right.
 */
using System;
using System.Collections;
using System.IO;
using System.Xml;


namespace PanelForm.Com.Obsaza.Webstorage.Model
{
    class PanelConfig
    {
        private static string _userid = "";
        private static string _pwd = "";
        private static string _OTP = "";
        private static string _tokenEncode = "";
        private static string _lang;
        private static Hashtable _wording;
        public static XmlDocument languageXml = new XmlDocument();

        /// <summary>
        /// Computed once, when the type is first used, from the current directory at that moment,
        /// and it ends with a backslash. Later changes to the current directory do not move it.
        /// </summary>
        public static string panelPath = Directory.GetCurrentDirectory() + "\\panel\\";
        public static string searchURL = "http://www.cloudspace.example/navigate/?";
        public static string pricing = "http://service.cloudspace.example/pricing/";
        public static string referral = "http://service.cloudspace.example/referral/";
        public static string forgetpass = "https://service.cloudspace.example/member/forgetpass/";
        public static string registertrialserver = "https://service.cloudspace.example/pro/";

        public static string Userid
        {
            get { return _userid; }
            set { _userid = value; }
        }

        public static string Pwd
        {
            get { return _pwd; }
            set { _pwd = value; }
        }
        public static string OTP
        {
            get { return _OTP; }
            set { _OTP = value; }
        }
        public static string TokenEncode
        {
            get { return _tokenEncode; }
            set { _tokenEncode = value; }
        }
        public static string Lang
        {
            get { return _lang; }
            set { _lang = value; }
        }

        public static Hashtable Wording
        {
            get { return _wording; }
            set
            {
                // Builds <i18n><language lang="…"><key>value</key>…</language></i18n> in a new
                // document. Hashtable enumeration order is not defined, so the order of the child
                // elements need not match the order of insertion.
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.LoadXml("<i18n/>");
                XmlElement languageElement = xmlDoc.CreateElement("language");
                languageElement.SetAttribute("lang", Lang);
                xmlDoc.DocumentElement.AppendChild(languageElement);
                foreach (DictionaryEntry vDictionaryEntry in value)
                {
                    // A key that is not a valid XML name, such as "two words" or "1st", makes
                    // CreateElement throw, and a non-string key or value fails the cast. Either
                    // way the entry is skipped with a console message, and the remaining entries
                    // are kept.
                    try
                    {
                        XmlElement elem = xmlDoc.CreateElement((String)vDictionaryEntry.Key);
                        elem.InnerText = (String)vDictionaryEntry.Value;
                        languageElement.AppendChild(elem);
                    }
                    catch (Exception xe)
                    {
                        Console.WriteLine(xe.Message);
                    }
                }

                // Both fields are replaced only after the loop, so a null value throws at foreach
                // and leaves the old table and XML in place. The getter returns the table itself,
                // so later edits to it do not reach languageXml.
                languageXml = xmlDoc;
                _wording = value;
            }
        }

    }
}
