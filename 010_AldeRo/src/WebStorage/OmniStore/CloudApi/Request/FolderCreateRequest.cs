/*
 * Builds the XML body of a create command for a folder. ToString writes a create element holding a
 * scrip, the token, user id and parent id, a fixed isencrypted value of 0 and the
 * SimpleBase64-encoded name. Inside it sits a nested attribute element, whose timestamp children
 * come from the supplied AttributeTag.
 */
using Obsaza.Utility;
using System;
using System.IO;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class FolderCreateRequest
    {
        public string token;
        public string parentFolderID;
        public string asusid;
        /// <summary>
        /// Supplies the children of the attribute element; if it is null, ToString throws
        /// NullReferenceException.
        /// </summary>
        public AttributeTag attr;
        public string folderName;

        public FolderCreateRequest(string asusid, string token, string parentFolderID, String folderName,AttributeTag attr)
        {
            this.asusid = asusid;
            this.token = token;
            this.parentFolderID = parentFolderID;
            this.folderName = folderName;
            this.attr = attr;
        }

        public override string ToString()
        {
            using (TextWriter tw = new Utf8StringWriter())
            {
                using (XmlWriter xmlWriter = XmlWriter.Create(tw))
                {
                    xmlWriter.WriteStartDocument();
                    xmlWriter.WriteStartElement("create");

                    xmlWriter.WriteElementString("scrip", Environment.TickCount.ToString());
                    xmlWriter.WriteElementString("token", this.token);
                    xmlWriter.WriteElementString("userid", this.asusid);
                    xmlWriter.WriteElementString("parent", this.parentFolderID);
                    xmlWriter.WriteElementString("isencrypted", "0");
                    xmlWriter.WriteElementString("display", SimpleBase64.Encode(this.folderName));
                    // The first WriteEndElement below closes this attribute element and the second
                    // closes create, so the two calls must stay in this order.
                    xmlWriter.WriteStartElement("attribute");
                    attr.writeXmlTag(xmlWriter);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                return tw.ToString();
            }
        }
    }
}
