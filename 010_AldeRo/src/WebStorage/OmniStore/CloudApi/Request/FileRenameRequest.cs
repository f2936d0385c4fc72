/*
 * Builds the XML body of a rename command. ToString writes a rename element holding a tick-count
 * scrip, the token, user id and item id, a fixed isencrypted flag of 0, and the new name encoded
 * with SimpleBase64. It returns the result as text declared as utf-8.
 */
using Obsaza.Utility;
using log4net;
using System;
using System.IO;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class FileRenameRequest
    {
        public string token;
        public string id;
        public string asusid;
        public string name;

        public FileRenameRequest(string asusid, string token, string id, string name)
        {
            this.asusid = asusid;
            this.token = token;
            this.id = id;
            this.name = name;
        }

        public override string ToString()
        {
            using (TextWriter tw = new Utf8StringWriter())
            {
                using (XmlWriter xmlWriter = XmlWriter.Create(tw))
                {
                    xmlWriter.WriteStartDocument();
                    xmlWriter.WriteStartElement("rename");

                    xmlWriter.WriteElementString("scrip", Environment.TickCount.ToString());
                    xmlWriter.WriteElementString("token", this.token);
                    xmlWriter.WriteElementString("userid", this.asusid);
                    xmlWriter.WriteElementString("id", this.id);
                    // Always 0 here, whatever the name.
                    xmlWriter.WriteElementString("isencrypted", "0");
                    // The element text is the SimpleBase64 form of the name, not the name itself;
                    // FolderRenameRequest and FolderCreateRequest encode names the same way.
                    xmlWriter.WriteElementString("display", SimpleBase64.Encode(this.name));

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                return tw.ToString();
            }
        }
    }
}
