/*
 * Builds the XML body of a remove command for a folder. ToString writes a remove element holding a
 * scrip, the token, user id and folder id, and an ischildonly flag of 1 or 0, and returns it as
 * text declared as utf-8.
 */
using System;
using System.IO;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class FolderRemoveRequest
    {
        public string token;
        public string folderID;
        public string asusid;
        /// <summary>
        /// The three-argument constructor leaves this at the bool default of false, so that form
        /// sends ischildonly 0 unless the field is set later.
        /// </summary>
        public Boolean ischildonly;

        public FolderRemoveRequest(string asusid, string token, string folderID,Boolean ischildonly)
        {
            this.asusid = asusid;
            this.token = token;
            this.folderID = folderID;
            this.ischildonly = ischildonly;
        }

        public FolderRemoveRequest(string asusid, string token, string folderID)
        {
            this.asusid = asusid;
            this.token = token;
            this.folderID = folderID;
        }

        public override string ToString()
        {
            using (TextWriter tw = new Utf8StringWriter())
            {
                using (XmlWriter xmlWriter = XmlWriter.Create(tw))
                {
                    xmlWriter.WriteStartDocument();
                    xmlWriter.WriteStartElement("remove");

                    xmlWriter.WriteElementString("scrip", Environment.TickCount.ToString());
                    xmlWriter.WriteElementString("token", this.token);
                    xmlWriter.WriteElementString("userid", this.asusid);
                    xmlWriter.WriteElementString("id", this.folderID);
                    // Written as 1 for true and 0 for false, not as the text of the bool.
                    xmlWriter.WriteElementString("ischildonly", this.ischildonly ? "1":"0");

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                return tw.ToString();
            }
        }
    }
}
