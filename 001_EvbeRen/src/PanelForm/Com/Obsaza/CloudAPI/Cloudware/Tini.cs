using System.Collections;
using System.IO;

namespace PanelForm.Com.Obsaza.CloudAPI.Cloudware
{
    /// <summary>
    /// Reads an ini file into key/value pairs; section headers and ; comments are skipped.
    /// </summary>
    public class Tini
    {
        public Hashtable getKeyValue(string iniPath)
        {
            Hashtable values = new Hashtable();
            foreach (string line in File.ReadAllLines(iniPath))
            {
                string text = line.Trim();
                int pos = text.IndexOf('=');
                if (text.StartsWith("[") || text.StartsWith(";") || pos <= 0)
                {
                    continue;
                }
                values[text.Substring(0, pos).Trim()] = text.Substring(pos + 1).Trim();
            }
            return values;
        }
    }
}
