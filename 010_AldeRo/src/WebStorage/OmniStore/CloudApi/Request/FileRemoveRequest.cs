/*
 * Builds the XML body of a remove command for one item id. ToString writes a scrip, the token,
 * user id and id inside a remove element and returns the text.
 */
using System;
using System.IO;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class FileRemoveRequest
    {
        public string token;
        public string fileId;
        public string asusid;

        public FileRemoveRequest(string asusid, string token, string fileId)
        {
            this.asusid = asusid;
            this.token = token;
            this.fileId = fileId;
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
                    // Unlike FolderRemoveRequest, no ischildonly element follows; apart from that,
                    // the two share the remove root and the element order.
                    xmlWriter.WriteElementString("id", this.fileId);

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                // Taken after the XmlWriter is disposed, so all of its output is in tw.
                return tw.ToString();
            }
        }
    }
}
