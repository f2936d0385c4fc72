/*
 * Builds the XML body of a move command for a folder. ToString writes a move element holding a
 * tick-count scrip, the token, user id, destination parent id and folder id, and returns it as
 * text declared as utf-8.
 */
using System;
using System.IO;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class FolderMoveRequest
    {
        public string token;
        public string parentFolderID;
        public string asusid;
        public string folderID;

        public FolderMoveRequest(string asusid, string token, string parentFolderID, string folderID)
        {
            this.asusid = asusid;
            this.token = token;
            this.parentFolderID = parentFolderID;
            this.folderID = folderID;
        }

        public override string ToString()
        {
            using (TextWriter tw = new Utf8StringWriter())
            {
                using (XmlWriter xmlWriter = XmlWriter.Create(tw))
                {
                    xmlWriter.WriteStartDocument();
                    xmlWriter.WriteStartElement("move");

                    // Each ToString call reads Environment.TickCount again, so two strings built
                    // from one object can differ in scrip.
                    xmlWriter.WriteElementString("scrip", Environment.TickCount.ToString());
                    xmlWriter.WriteElementString("token", this.token);
                    xmlWriter.WriteElementString("userid", this.asusid);
                    xmlWriter.WriteElementString("parent", this.parentFolderID);
                    // The folder id goes in an element named id, which gives the same layout as
                    // FileMoveRequest.
                    xmlWriter.WriteElementString("id", this.folderID);

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                return tw.ToString();
            }
        }
    }
}
