/*
 * Builds the XML body of a propfind lookup. ToString writes a propfind element holding the token,
 * user id and parent id, the SimpleBase64-encoded name to find, and a type string picked from a
 * table by the enum value. Unlike the other requests that carry a token, it writes no scrip
 * element.
 */
using System;
using System.IO;
using System.Xml;
using Obsaza.Utility;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class PropFindRequest
    {
        public enum Type {
            folder,
            file,
            unknown
        };
        /// <summary>
        /// Indexed by the Type value, so its order must match the enum: folder is 0, file is 1 and
        /// unknown is 2.
        /// </summary>
        private static readonly string[] sysStringValues = { "system.folder", "system.file", "system.unknown" };

        public string token;
        public string find;
        public string asusid;
        public string parent;
        public Type type = Type.unknown;

        public PropFindRequest(string asusid, string token, string parent, string find, Type type) {
            this.asusid = asusid;
            this.token = token;
            this.parent = parent;
            this.find = find;
            this.type = type;
        }

        public override string ToString()
        {
            using (TextWriter tw = new Utf8StringWriter())
            {
                using (XmlWriter xmlWriter = XmlWriter.Create(tw))
                {
                    xmlWriter.WriteStartDocument();
                    xmlWriter.WriteStartElement("propfind");
                    xmlWriter.WriteElementString("token", this.token);
                    xmlWriter.WriteElementString("userid", this.asusid);
                    xmlWriter.WriteElementString("parent", this.parent);
                    xmlWriter.WriteElementString("find", SimpleBase64.Encode(this.find));
                    // The cast maps Type.file to 1 and so to system.file; any integer outside 0 to
                    // 2 cast into Type throws IndexOutOfRangeException here.
                    xmlWriter.WriteElementString("type", sysStringValues[(int)type]);
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                return tw.ToString();
            }
        }
    }
}
