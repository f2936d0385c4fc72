using PanelForm.Com.Obsaza.CloudAPI.Response;
using System.IO;
using System.Xml;

namespace PanelForm.Com.Obsaza.CloudAPI.Sax
{
    public class RequestTokenSax : BaseXmlReader
    {
        private RequestTokenResponse response = new RequestTokenResponse();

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
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.Status = reader.Value.ToString();
                                }
                                break;
                            case "content":
                                this.getContent();
                                break;
                        }
                        break;
                }
            }

            return response;
        }

        private void getContent()
        {
            while (reader.Read())
            {
                switch (reader.NodeType)
                {
                    case XmlNodeType.Element:
                        string name = reader.Name;
                        switch (name)
                        {
                            case "status":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.contentStatus = reader.Value.ToString();
                                }
                                break;
                            case "token":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.token = reader.Value.ToString();
                                }
                                break;
                            case "tokenexpiretime":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.tokenexpiretime = reader.Value.ToString();
                                }
                                break;

                        }
                        break;
                }
            }
        }
    }
}
