/*
 * Reads an XML response stream forward with an XmlReader and fills a SetChangeSeqResponse from it,
 * keeping only the text of "status" elements and ignoring every other node.
 */
using System.IO;
using System.Xml;
using PanelForm.Com.Obsaza.CloudAPI.Response;

namespace PanelForm.Com.Obsaza.CloudAPI.Sax
{
    public class SetChangeSeq : BaseXmlReader
    {
        /// <summary>
        /// Created once per reader instance, so repeated getResponse calls return the same object,
        /// with Status overwritten by each later stream.
        /// </summary>
        private PanelForm.Com.Obsaza.CloudAPI.Response.SetChangeSeqResponse response = new PanelForm.Com.Obsaza.CloudAPI.Response.SetChangeSeqResponse();

        public override PanelForm.Com.Obsaza.CloudAPI.Response.ApiResponse getResponse(Stream s)
        {
            this.reader = XmlReader.Create(s);
            while (reader.Read())
            {
                switch (reader.NodeType)
                {
                    case XmlNodeType.Element:
                        string name = reader.Name;
                        switch (name)
                        {
                            case "status":
                                // Only a text node directly after the start tag counts, so an
                                // empty status element leaves Status unchanged, and with several
                                // status elements the last one wins.
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.Status = reader.Value.ToString();
                                }
                                break;
                        }
                        break;

                }
            }

            return response;
        }
    }
}
