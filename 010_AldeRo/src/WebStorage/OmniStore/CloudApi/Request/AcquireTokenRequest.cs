/*
 * Holds the three sign-in values and writes them as the aaa request XML that ApiProxy.acquireToken
 * posts.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.IO;


namespace WebStorage.OmniStore.CloudApi.Request
{
    public class AcquireTokenRequest
    {
        public String asusid;
        public String symPwd;
        public String pkey;


        public AcquireTokenRequest(String asusid, String symPwd, String pkey)
        {
            this.asusid = asusid;
            this.symPwd = symPwd;
            this.pkey = pkey;
        }

        public override String ToString()
        {
            using (TextWriter stringWriter = new Utf8StringWriter())
            {
                using (XmlWriter xmlWriter = XmlWriter.Create(stringWriter))
                {
                    xmlWriter.WriteStartDocument();
                    xmlWriter.WriteStartElement("aaa");
                    xmlWriter.WriteElementString("userid", asusid);
                    xmlWriter.WriteElementString("symmetrypwd", symPwd);
                    // Only the first 24 characters of pkey are sent; a key shorter than 24
                    // characters throws ArgumentOutOfRangeException.
                    xmlWriter.WriteElementString("progkey", pkey.Substring(0, 24));
                    // time is the tick count in milliseconds since system start, not wall-clock
                    // time.
                    xmlWriter.WriteElementString("time", Convert.ToString(Environment.TickCount));
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                return stringWriter.ToString();
            }
        }
    }
}
