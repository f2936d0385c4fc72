/*
 * Builds the XML body of a token request under an aaa root. ToString writes the user id and hashed
 * password, then the previous token only when one was given, then a tick-count time value, and
 * returns text declared as utf-8.
 */
using System;
using System.IO;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class RequestTokenRequest
    {
        public string asusid;
        public string hashedPwd;
        /// <summary>
        /// The two-argument constructor leaves this null, which keeps the token element out of the
        /// output.
        /// </summary>
        public string lasttoken;

        public RequestTokenRequest(string asusid, string hashedPwd)
        {
            this.asusid = asusid;
            this.hashedPwd = hashedPwd;
        }

        public RequestTokenRequest(string asusid, string hashedPwd,string lasttoken)
        {
            this.asusid = asusid;
            this.hashedPwd = hashedPwd;
            this.lasttoken = lasttoken;
        }

        public override string ToString()
        {
            using (TextWriter tw = new Utf8StringWriter())
            {
                using (XmlWriter xmlWriter = XmlWriter.Create(tw))
                {
                    xmlWriter.WriteStartDocument();
                    xmlWriter.WriteStartElement("aaa");
                    xmlWriter.WriteElementString("userid", this.asusid);
                    xmlWriter.WriteElementString("password", this.hashedPwd);
                    if (!string.IsNullOrEmpty(lasttoken))
                    {
                        xmlWriter.WriteElementString("token", this.lasttoken);
                    }
                    // Milliseconds since system start, so it changes between calls; here it is
                    // named time rather than scrip and comes last.
                    xmlWriter.WriteElementString("time", Environment.TickCount.ToString());
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                return tw.ToString();
            }
        }
    }
}
