/*
 * Turns a reply stream into an ApiResponse; BaseApi calls the reader set for the current request.
 */
using System.IO;
using System.Xml;
using PanelForm.Com.Obsaza.CloudAPI.Response;

namespace PanelForm.Com.Obsaza.CloudAPI.Sax
{
    public abstract class BaseXmlReader
    {
        protected XmlReader reader;

        public abstract ApiResponse getResponse(Stream s);
    }
}
