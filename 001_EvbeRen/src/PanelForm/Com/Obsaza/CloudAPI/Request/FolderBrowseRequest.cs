/*
 * Builds a folder-browse request for the cloud API. The token and folder id are held in settable
 * properties, and toXml serializes them into a URL-encoded query fragment.
 */
using System;
using System.Text;
using System.IO;
using System.Xml;
using System.Web;

namespace PanelForm.Com.Obsaza.CloudAPI.Request
{
    public class FolderBrowseRequest : ApiRequest
    {
        private String _token, _fid;

        public FolderBrowseRequest(String token, String folderid)
        {
            _token = token;
            _fid = folderid;
        }

        public String Token
        {
            get { return _token; }
            set { _token = value; }
        }

        public String FolderId
        {
            get { return _fid; }
            set { _fid = value; }
        }

    	internal string toXml()
    	{
			Stream ms = new MemoryStream();
			XmlWriterSettings setting = new XmlWriterSettings();
			setting.Encoding = System.Text.Encoding.UTF8;
			setting.Indent = true;
			
			using (XmlWriter writer = XmlWriter.Create(ms, setting)) 
			{
				writer.WriteStartElement("browse");
				
				WriteTag(writer, "token", Token);
				// The scrip value comes from Environment.TickCount, so it varies with the time of
				// each call.
				WriteTag(writer, "scrip", Environment.TickCount.ToString());
				WriteTag(writer, "folderid", FolderId);
					
				writer.WriteFullEndElement();
			}
			
			System.IO.TextReader read = new StreamReader(ms);
    		// The writer is disposed first so its output is flushed while the memory stream stays
    		// open. The stream must then be rewound to zero, or ReadToEnd returns nothing.
    		ms.Seek(0, SeekOrigin.Begin);
    		string data = read.ReadToEnd();
    		return "?xml=" + HttpUtility.UrlEncode(data);
    	}
    }
}
