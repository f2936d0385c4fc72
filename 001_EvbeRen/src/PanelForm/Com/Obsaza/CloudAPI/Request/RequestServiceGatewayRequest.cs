/*
 * Builds the query string for a service-gateway request. The constructor stores the user id and
 * password, and toXml writes them into a small UTF-8 XML document along with fixed language,
 * service, client and OS values, then returns that document URL-encoded after "?xml=". The
 * password itself is not written; only the result of hashing its lowercased form is.
 */
using System;
using System.IO;
using System.Text;
using System.Web;
using System.Xml;
using PanelForm.Com.Obsaza.CloudAPI.Response;

namespace PanelForm.Com.Obsaza.CloudAPI.Request
{
    public class RequestServiceGatewayRequest : ApiRequest
    {
        private string _uid;
        private string _pwd;
        public RequestServiceGatewayRequest(string uid, string pwd)
        {
            this.uid = uid;
            this.pwd = pwd;
        }


        public string uid
        {
            get { return _uid; }
            set { _uid = value; }
        }

        public string pwd
        {
            get { return _pwd; }
            set { _pwd = value; }
        }


        internal string toXml()
        {
            // Build Xml with xw...
            Stream s = new MemoryStream();
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Encoding = Encoding.UTF8;
            settings.Indent = true;

            using (XmlWriter xw = XmlWriter.Create(s, settings))
            {
                xw.WriteStartElement("requestservicegateway");
                WriteTag(xw, "userid", uid);
                // Lowercasing before hashing makes the password case-insensitive here, and a null
                // pwd throws a NullReferenceException at ToLower.
                WriteTag(xw, "password", MD5Core.GetHashString(pwd.ToLower()));
                WriteTag(xw, "language", "en_US");
                WriteTag(xw, "service", "1");
                xw.WriteStartElement("client");
                WriteTag(xw, "c", "0");
                WriteTag(xw, "ver", "0.5");
                xw.WriteEndElement();
                xw.WriteStartElement("os");
                WriteTag(xw, "name", "Windows7");
                WriteTag(xw, "ver", "6_1");
                xw.WriteEndElement();
                // Environment.TickCount is milliseconds since system start held in an int, so
                // after about 24.9 days of uptime this text can be negative.
                WriteTag(xw, "time", Environment.TickCount.ToString());
                xw.WriteFullEndElement();
            } // dispose

            TextReader tr = new StreamReader(s);
            // Disposing the writer in the using block flushed it and left the position at the end,
            // so without this seek ReadToEnd would return an empty string. The StreamReader also
            // detects and drops the byte order mark that Encoding.UTF8 writes.
            s.Seek(0, SeekOrigin.Begin);
            string xml = tr.ReadToEnd();

            return "?xml=" + HttpUtility.UrlEncode(xml);
        }
    }
}
