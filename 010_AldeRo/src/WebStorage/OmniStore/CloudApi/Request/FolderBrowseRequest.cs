/*
 * Builds the XML body of a plain browse command. ToString writes a browse element holding a
 * tick-count scrip, the token, user id, folder id and culture language, and returns it as text
 * declared as utf-8. It writes the fixed part of BrowseFolderRequest's output, without type,
 * paging or sort fields.
 */
using System;
using System.IO;
using System.Threading;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class FolderBrowseRequest
    {
        public string token;
        public string folderID;
        public string asusid;
        /// <summary>
        /// Taken from the current thread's culture when the class is first used, with hyphens
        /// turned into underscores, so zh-TW becomes zh_TW.
        /// </summary>
        private static readonly string language = Thread.CurrentThread.CurrentCulture.Name.Replace('-', '_');

        public FolderBrowseRequest(string asusid, string token, string folderID)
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
                    xmlWriter.WriteStartElement("browse");

                    xmlWriter.WriteElementString("scrip", Environment.TickCount.ToString());
                    xmlWriter.WriteElementString("token", this.token);
                    xmlWriter.WriteElementString("userid", this.asusid);
                    xmlWriter.WriteElementString("folderid", this.folderID);
                    xmlWriter.WriteElementString("language", language);

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                return tw.ToString();
            }
        }
    }
}
