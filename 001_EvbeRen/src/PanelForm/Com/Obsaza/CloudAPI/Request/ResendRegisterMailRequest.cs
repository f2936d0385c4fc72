/*
 * Builds the query string that asks the service portal to resend the registration mail: the id as
 * email and the MD5 of the lowered password, URL-encoded as the xml parameter.
 */
using System;
using System.IO;
using System.Text;
using System.Web;
using System.Xml;

namespace PanelForm.Com.Obsaza.CloudAPI.Request
{
    public class ResendRegisterMailRequest : ApiRequest
    {
        public string uid;
        public string pwd;

        public ResendRegisterMailRequest(string uid, string pwd)
        {
            this.uid = uid;
            this.pwd = pwd;
        }

        internal string toXml()
        {
            Stream s = new MemoryStream();
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Encoding = Encoding.UTF8;
            settings.Indent = true;

            using (XmlWriter xw = XmlWriter.Create(s, settings))
            {
                xw.WriteStartElement("resendregistrationemail");
                WriteTag(xw, "email", uid);
                // Lowering first gives the same hash whatever the password's case; MD5Core returns
                // 32 upper-case hex digits.
                WriteTag(xw, "hashpwd", MD5Core.GetHashString(pwd.ToLower()));
                xw.WriteFullEndElement();
            }

            TextReader tr = new StreamReader(s);
            s.Seek(0, SeekOrigin.Begin);
            string xml = tr.ReadToEnd();

            return "?xml=" + HttpUtility.UrlEncode(xml);
        }
    }
}
