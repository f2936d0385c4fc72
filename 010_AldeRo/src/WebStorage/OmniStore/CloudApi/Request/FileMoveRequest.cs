/*
 * Builds the XML body of a move command for a file. ToString writes a move element holding a
 * tick-count scrip, the token, user id, destination parent id and item id, and returns it as text
 * declared as utf-8.
 */
using System;
using System.IO;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class FileMoveRequest
    {
        public string token;
        public string parentFolderID;
        public string asusid;
        public string id;

        public FileMoveRequest(string asusid, string token, string parentFolderID, string id)
        {
            this.asusid = asusid;
            this.token = token;
            this.parentFolderID = parentFolderID;
            this.id = id;
        }

        public override string ToString()
        {
            using (TextWriter tw = new Utf8StringWriter())
            {
                using (XmlWriter xmlWriter = XmlWriter.Create(tw))
                {
                    xmlWriter.WriteStartDocument();
                    xmlWriter.WriteStartElement("move");

                    // Environment.TickCount is milliseconds since system start as an int, so two
                    // calls in the same tick get the same scrip, and the value turns negative
                    // after about 24.9 days.
                    xmlWriter.WriteElementString("scrip", Environment.TickCount.ToString());
                    xmlWriter.WriteElementString("token", this.token);
                    xmlWriter.WriteElementString("userid", this.asusid);
                    // FolderMoveRequest produces this same element layout, so the body alone does
                    // not show whether a file or a folder is being moved.
                    xmlWriter.WriteElementString("parent", this.parentFolderID);
                    xmlWriter.WriteElementString("id", this.id);

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                return tw.ToString();
            }
        }
    }
}
