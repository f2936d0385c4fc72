/*
 * Picks the interface language and loads its strings. LanguageSetCheck takes the user's saved
 * choice from the registry or, when there is none, the installed UI culture. It reduces that value
 * by prefix to one of a fixed set of codes and returns the code in lowercase with a hyphen.
 * loadString then reads that code's .resx file from the panel folder into languageString, falling
 * back to en-us when the file is missing.
 */
using Microsoft.Win32;
using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Resources;
using PanelForm.Com.Obsaza.Webstorage.Model;

namespace PanelForm.Com.Obsaza.Webstorage.Helper
{
    class GetLanguage
    {
        /// <summary>
        /// Filled by loadString with trimmed keys and values. The table is never cleared, so each
        /// key can be added only once per instance.
        /// </summary>
        public Hashtable languageString = new Hashtable();

        /// <summary>
        /// 判斷使用者設定或系統的語系，若是沒有對應的語系就使用英文
        /// </summary>
        public string LanguageSetCheck()
        {
            string SystemLanguage = "";
            RegistryKey userKey = Registry.CurrentUser.OpenSubKey("Software\\OBSAZA\\OmniStore\\YoStore");
            // GetValue returns the default "" when the value is absent, and the cast throws
            // InvalidCastException if the value is stored as a non-string type.
            SystemLanguage = userKey == null ? "" : (string)userKey.GetValue("UserLanguage", "");
            if (SystemLanguage == "" || SystemLanguage == null)
            {
                if (SystemLanguage == null || SystemLanguage.Length == 0)
                {
                    // InstalledUICulture is the language the operating system was installed with,
                    // not the current user's display language.
                    SystemLanguage = CultureInfo.InstalledUICulture.Name;
                }
            }
            else
            {
                // A saved value such as "pt_BR" becomes "pt-br" after lowercasing, which matches
                // the culture-name form that the prefix tests below use.
                SystemLanguage = SystemLanguage.Replace("_", "-");
            }
            SystemLanguage = SystemLanguage.ToLower();
            // The tests check prefixes in this order, so region variants collapse: "fr-CA" gives
            // "fr_FR" and "es-MX" gives "es_ES". Any language not listed gives "en_US".
            if (SystemLanguage.StartsWith("ar"))
            {
                SystemLanguage = "ar_AE";
            }
            else if (SystemLanguage.StartsWith("cs"))
            {
                SystemLanguage = "cs_CZ";
            }
            else if (SystemLanguage.StartsWith("da"))
            {
                SystemLanguage = "da_DK";
            }
            else if (SystemLanguage.StartsWith("de"))
            {
                SystemLanguage = "de_DE";
            }
            else if (SystemLanguage.StartsWith("el"))
            {
                SystemLanguage = "el_GR";
            }
            else if (SystemLanguage.StartsWith("es"))
            {
                SystemLanguage = "es_ES";
            }
            else if (SystemLanguage.StartsWith("fi"))
            {
                SystemLanguage = "fi_FI";
            }
            else if (SystemLanguage.StartsWith("fr"))
            {
                SystemLanguage = "fr_FR";
            }
            else if (SystemLanguage.StartsWith("hu"))
            {
                SystemLanguage = "hu_HU";
            }
            else if (SystemLanguage.StartsWith("it"))
            {
                SystemLanguage = "it_IT";
            }
            else if (SystemLanguage.StartsWith("ja"))
            {
                SystemLanguage = "ja_JP";
            }
            else if (SystemLanguage.StartsWith("ko"))
            {
                SystemLanguage = "ko_KR";
            }
            else if (SystemLanguage.StartsWith("nb"))
            {
                SystemLanguage = "nb_NO";
            }
            else if (SystemLanguage.StartsWith("nl"))
            {
                SystemLanguage = "nl_NL";
            }
            else if (SystemLanguage.StartsWith("pl"))
            {
                SystemLanguage = "pl_PL";
            }
            else if (SystemLanguage.StartsWith("pt") && !SystemLanguage.StartsWith("pt-br"))
            {
                // Brazilian Portuguese is excluded here so that "pt-br" reaches its own branch
                // below and becomes "pt_BR", while "pt-pt" or a plain "pt" becomes "pt_PT".
                SystemLanguage = "pt_PT";
            }
            else if (SystemLanguage.StartsWith("ru"))
            {
                SystemLanguage = "ru_RU";
            }
            else if (SystemLanguage.StartsWith("sk"))
            {
                SystemLanguage = "sk_SK";
            }
            else if (SystemLanguage.StartsWith("sv"))
            {
                SystemLanguage = "sv_SE";
            }
            else if (SystemLanguage.StartsWith("th"))
            {
                SystemLanguage = "th_TH";
            }
            else if (SystemLanguage.StartsWith("tr"))
            {
                SystemLanguage = "tr_TR";
            }
            else if (SystemLanguage.StartsWith("vi"))
            {
                SystemLanguage = "vi_VN";
            }
            else if (SystemLanguage.StartsWith("en"))
            {
                SystemLanguage = "en_US";
            }
            else if (SystemLanguage.StartsWith("pt-br"))
            {
                SystemLanguage = "pt_BR";
            }
            else if (SystemLanguage.StartsWith("pt-br"))
            {
                SystemLanguage = "pt_BR";
            }
            else if (SystemLanguage.StartsWith("zh-cn"))
            {
                // zh-cn and zh-sg both map to zh_CN, and zh-tw, zh-hk and zh-mo map to zh_TW
                // below. A bare "zh" matches none of these and falls through to en_US.
                SystemLanguage = "zh_CN";
            }
            else if (SystemLanguage.StartsWith("zh-sg"))
            {
                SystemLanguage = "zh_CN";
            }
            else if (SystemLanguage.StartsWith("zh-tw"))
            {
                SystemLanguage = "zh_TW";
            }
            else if (SystemLanguage.StartsWith("zh-hk"))
            {
                SystemLanguage = "zh_TW";
            }
            else if (SystemLanguage.StartsWith("zh-mo"))
            {
                SystemLanguage = "zh_TW";
            }
            else
            {
                SystemLanguage = "en_US";
            }
            // Returns the code in the same lowercase hyphen form as loadString's fallback name:
            // "zh_TW" becomes "zh-tw", which loadString turns into the file name zh-tw.resx.
            SystemLanguage = SystemLanguage.ToLower().Replace("_", "-");
            return SystemLanguage;
        }

        public void loadString(string language)
        {
            // There is only this one fallback; no other file is tried when en-us.resx is missing
            // too.
            if (!File.Exists(PanelConfig.panelPath + "\\Language\\" + language + ".resx"))
            {
                language = "en-us";
            }
            ResXResourceReader rsxr = new ResXResourceReader(PanelConfig.panelPath + "\\Language\\" + language + ".resx");
            // Each key and value is cast to string, so a non-string resource throws
            // InvalidCastException. Hashtable.Add throws ArgumentException on a key already
            // present. That includes two keys that differ only in surrounding whitespace, and the
            // keys added again by a second call on the same instance.
            foreach (DictionaryEntry d in rsxr)
                languageString.Add(((string)d.Key).Trim(), ((string)d.Value).Trim());
        }


        public void replaceLanguage()
        {
        }

    }
}
