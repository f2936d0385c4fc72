/*
 * Builds the query string for a token request. The constructors store the user id, password,
 * optional token and optional extra password. toXml writes them into an aaa element with a
 * tick-count time and hashes the lowercased password. It returns the XML URL-encoded after
 * "?xml=", and the optional elements are left out while they hold an empty string.
 */
using System;
using System.IO;
using System.Text;
using System.Web;
using System.Xml;

namespace PanelForm.Com.Obsaza.CloudAPI.Request
{
    public class RequestTokenRequest : ApiRequest
    {
        private string _uid;
        private string _pwd;
        private string _token;
        /// <summary>
        /// Starts as an empty string so that toXml omits auxpassword when the first constructor is
        /// used.
        /// </summary>
        private string _auxpassword = "";


        public RequestTokenRequest(string uid, string pwd, string token = "")
        {
            this.uid = uid;
            this.pwd = pwd;
            this.Token = token;
        }
        /// <summary>
        /// A call with exactly three strings binds to the first constructor, because C# prefers the
        /// overload that needs no default arguments, so the third string becomes the token; passing
        /// an extra password takes four arguments.
        /// </summary>
        public RequestTokenRequest(string uid, string pwd, string auxpassword, string token = "")
        {
            this.uid = uid;
            this.pwd = pwd;
            this.Token = token;
            this.Auxpassword = auxpassword;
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

        public string Token
        {
            get { return _token; }
            set { _token = value; }
        }

        public string Auxpassword
        {
            get { return _auxpassword; }
            set { _auxpassword = value; }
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
                xw.WriteStartElement("aaa");
                WriteTag(xw, "userid", uid);
                WriteTag(xw, "password", MD5Core.GetHashString(pwd.ToLower()));
                if (Token != "")
                {
                    WriteTag(xw, "token", Token);
                }
                // The time element is written between token and auxpassword, giving the order
                // userid, password, token, time, auxpassword.
                WriteTag(xw, "time", Environment.TickCount.ToString());
                if (Auxpassword != "")
                {
                    WriteTag(xw, "auxpassword", Auxpassword);
                }

                xw.WriteFullEndElement();
            } // dispose

            TextReader tr = new StreamReader(s);
            s.Seek(0, SeekOrigin.Begin);
            string xml = tr.ReadToEnd();

            return "?xml=" + HttpUtility.UrlEncode(xml);
        }
    }
}
