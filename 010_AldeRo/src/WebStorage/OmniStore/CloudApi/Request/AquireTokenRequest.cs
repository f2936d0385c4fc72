/*
 * Holds a user id and an already hashed password, and serializes them with a tick-count timestamp
 * into a small XML request document whose root element is aaa.
 */
using System;
using System.IO;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class AquireTokenRequest
    {

        public string asusid;
        public string hashedPwd;

        public AquireTokenRequest(string asusid, string hashedPwd)
        {
            this.asusid = asusid;
            this.hashedPwd = hashedPwd;

        }

        public override string ToString()
        {
            string requestXml;
            using (TextWriter stringWriter = new Utf8StringWriter())
            {
                using (XmlWriter writer = XmlWriter.Create(stringWriter))
                {
                    writer.WriteStartDocument();
                    writer.WriteStartElement("aaa");
                    writer.WriteElementString("userid", asusid);
                    writer.WriteElementString("password", hashedPwd);
                    // Environment.TickCount counts milliseconds since system start as an int, so
                    // this value can turn negative once it wraps.
                    writer.WriteElementString("time", Environment.TickCount.ToString());
                    writer.WriteEndElement();
                    writer.WriteEndDocument();
                }
                // This is read only after the XmlWriter has been disposed, which flushes its
                // buffered output into the string writer.
                requestXml = stringWriter.ToString();
            }
            return requestXml;
        }
    }
}
