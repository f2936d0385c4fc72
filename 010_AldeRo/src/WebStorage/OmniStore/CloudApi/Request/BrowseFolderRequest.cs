/*
 * Builds the XML body of a browse command as text declared as utf-8. ToString writes a browse
 * element holding a tick-count scrip, the token, user id, folder id and culture language, then an
 * optional type, optional paging and the sort settings. Callers set pageno, pagesize and the sort
 * fields after construction and before calling ToString. Each call reads the tick count again, so
 * the scrip can change between calls.
 */
using System;
using System.IO;
using System.Threading;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class BrowseFolderRequest
    {
        public string token;
        public string folderID;
        public string asusid;
        public string type = "folder";
        public string pageno;
        public string pagesize;
        public string sortby = "1";
        public string sortdirection = "0";
        /// <summary>
        /// Computed once, from the culture of whichever thread first touches the class; hyphens
        /// become underscores, so en-US becomes en_US.
        /// </summary>
        private static readonly string language = Thread.CurrentThread.CurrentCulture.Name.Replace('-', '_');

        public BrowseFolderRequest(string asusid, string token, string folderID,string type)
        {
            this.asusid = asusid;
            this.token = token;
            this.folderID = folderID;
            this.type = type;
        }

        public override string ToString()
        {
            // Utf8StringWriter makes XmlWriter declare utf-8 instead of the utf-16 that a plain
            // StringWriter reports.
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

                        // The constructor overwrites the default folder; a null or empty type
                        // leaves the element out.
                        if (!String.IsNullOrEmpty(type))
                        {
                            xmlWriter.WriteElementString("type", type);
                        }
                        // Paging is written only when both values are non-empty, so setting just
                        // one sends neither.
                        if (!String.IsNullOrEmpty(pageno) && !String.IsNullOrEmpty(pagesize))
                        {
                            xmlWriter.WriteElementString("pageno", pageno);
                            xmlWriter.WriteElementString("pagesize", pagesize);
                        }
                        xmlWriter.WriteElementString("sortby", sortby);
                        xmlWriter.WriteElementString("sortdirection", sortdirection);

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                // Read after the inner using block, so the disposed XmlWriter has already flushed
                // its buffered output into tw.
                return tw.ToString();
            }
        }
    }
}
