/*
 * Turns an account-information reply into an AccountInfoResponse by walking the stream node by
 * node with an XmlReader. Elements are matched by name alone, at any depth. For each of the eight
 * known names the text of the following node is copied into the matching field, and every other
 * node is passed over. The reader is kept in the inherited reader field, and the response object
 * it fills is the one returned.
 */
using PanelForm.Com.Obsaza.CloudAPI.Response;
using System.IO;
using System.Xml;

namespace PanelForm.Com.Obsaza.CloudAPI.Sax
{
    public class AccountInfoSax : BaseXmlReader
    {
        /// <summary>
        /// Created once per parser instance, so calling getResponse again on the same instance
        /// returns the same object, and values from the earlier stream remain wherever the new
        /// stream lacks them.
        /// </summary>
        private AccountInfoResponse response = new AccountInfoResponse();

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
                                // This Read steps onto the element's content. Text such as
                                // <status>0</status> gives "0", while an empty element, a child
                                // element or a CDATA section is not a Text node, so the field
                                // keeps its current value. The consumed node is not seen again by
                                // the outer loop, and a repeated element overwrites the earlier
                                // value.
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.Status = reader.Value.ToString();
                                }
                                break;
                            case "account":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.account = reader.Value.ToString();
                                }
                                break;
                            case "capacity":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.capacity = reader.Value.ToString();
                                }
                                break;
                            case "uploadbandwidth":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.uploadbandwidth = reader.Value.ToString();
                                }
                                break;
                            case "downloadbandwidth":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.downloadbandwidth = reader.Value.ToString();
                                }
                                break;
                            case "usedcapacity":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.usedcapacity = reader.Value.ToString();
                                }
                                break;
                            case "freecapacity":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.freecapacity = reader.Value.ToString();
                                }
                                break;
                            case "expire":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.expire = reader.Value.ToString();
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
