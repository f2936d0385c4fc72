/*
 * Builds the XML body of a rename command for a folder. ToString writes a rename element holding a
 * tick-count scrip, the token, user id and folder id, a fixed isencrypted value of 0 and the
 * SimpleBase64-encoded new name, and returns it as text declared as utf-8. Apart from the field
 * names, it matches FileRenameRequest.
 */
using Obsaza.Utility;
using log4net;
using System;
using System.IO;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class FolderRenameRequest
    {
        public string token;
        public string folderID;
        public string asusid;
        public string folderName;

        public FolderRenameRequest(string asusid, string token, string folderID, String folderName)
        {
            this.asusid = asusid;
            this.token = token;
            this.folderID = folderID;
            this.folderName = folderName;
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
                    xmlWriter.WriteElementString("id", this.folderID);
                    xmlWriter.WriteElementString("isencrypted", "0");
                    // The new name is sent only in encoded form under display; no element carries
                    // the plain name.
                    xmlWriter.WriteElementString("display", SimpleBase64.Encode(this.folderName));

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                return tw.ToString();
            }
        }
    }
}
