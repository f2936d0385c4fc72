/*
 * Builds the XML body of a sumfoldersize command. ToString writes a tick-count scrip, the token,
 * user id and folder id inside a sumfoldersize element and returns text declared as utf-8.
 */
using System;
using System.IO;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class SumFolderSizeRequest
    {
        public string token;
        public string folderID;
        public string asusid;

        public SumFolderSizeRequest(string asusid, string token, string folderID)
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
                    xmlWriter.WriteStartElement("sumfoldersize");

                    xmlWriter.WriteElementString("scrip", Environment.TickCount.ToString());
                    xmlWriter.WriteElementString("token", this.token);
                    xmlWriter.WriteElementString("userid", this.asusid);
                    // The folder goes in folderid, as in the browse requests, and not in an id
                    // element as in the move and remove requests.
                    xmlWriter.WriteElementString("folderid", this.folderID);

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                return tw.ToString();
            }
        }
    }
}
