/*
 * Builds the XML body of a requestservicegateway call from a user id and an already hashed
 * password. ToString writes those two values, the culture language and a fixed service value of 1,
 * with no token or scrip, and returns text declared as utf-8.
 */
using System;
using System.IO;
using System.Threading;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class RequestServiceGatewayRequest
    {
        public string asusid;
        /// <summary>
        /// Written exactly as given; this class does no hashing of its own.
        /// </summary>
        public string hashedPwd;
        private static readonly string language = Thread.CurrentThread.CurrentCulture.Name.Replace('-', '_');

        public RequestServiceGatewayRequest(string asusid, string hashedPwd)
        {
            this.asusid = asusid;
            this.hashedPwd = hashedPwd;
        }

        public override string ToString()
        {
            using (TextWriter tw = new Utf8StringWriter())
            {
                using (XmlWriter xmlWriter = XmlWriter.Create(tw))
                {
                    xmlWriter.WriteStartDocument();
                    xmlWriter.WriteStartElement("requestservicegateway");

                    xmlWriter.WriteElementString("userid", this.asusid);
                    xmlWriter.WriteElementString("password", this.hashedPwd);
                    xmlWriter.WriteElementString("language", language);
                    // Fixed at 1 for every request this class builds.
                    xmlWriter.WriteElementString("service", "1");

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                }
                return tw.ToString();
            }
        }
    }
}
