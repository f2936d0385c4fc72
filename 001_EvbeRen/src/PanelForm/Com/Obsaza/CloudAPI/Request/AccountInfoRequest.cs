/*
 * Builds the query string for an account-information call: a getinfo element holding the token,
 * the user id and the current tick count as time, URL-encoded into one xml parameter.
 */
using System;
using System.IO;
using System.Text;
using System.Web;
using System.Xml;

namespace PanelForm.Com.Obsaza.CloudAPI.Request
{
    public class AccountInfoRequest : ApiRequest
    {
        public string uid;
        public string Token;

        public AccountInfoRequest(string uid, string token)
        {
            this.uid = uid;
            this.Token = token;
        }

        /// <summary>
        /// The result starts with "?xml=" so BaseApi.send can append it straight after the path.
        /// </summary>
        internal string toXml()
        {
            Stream s = new MemoryStream();
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Encoding = Encoding.UTF8;
            settings.Indent = true;

            using (XmlWriter xw = XmlWriter.Create(s, settings))
            {
                xw.WriteStartElement("getinfo");
                WriteTag(xw, "token", Token);
                WriteTag(xw, "userid", uid);
                WriteTag(xw, "time", Environment.TickCount.ToString());
                xw.WriteFullEndElement();
            }

            TextReader tr = new StreamReader(s);
            // Disposing the writer flushed it, and writing left the stream's position at the end,
            // so it is rewound before reading.
            s.Seek(0, SeekOrigin.Begin);
            string xml = tr.ReadToEnd();

            return "?xml=" + HttpUtility.UrlEncode(xml);
        }
    }
}
