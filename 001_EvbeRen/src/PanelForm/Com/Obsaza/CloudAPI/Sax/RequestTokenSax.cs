/*
 * Parses a token reply into a RequestTokenResponse. The main loop copies the text of status,
 * token, inforelay, webrelay and searchserver. It passes the shared reader to getPackage for
 * package and to getContent for content. getPackage returns at the end of its element but
 * getContent reads to the end of the stream, so the document order of these elements decides which
 * of them are stored.
 */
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
                            // Once content is reached, the rest of the stream goes to getContent.
                            // A package, inforelay, webrelay or searchserver that appears after it
                            // is not stored, and later status text goes to contentStatus instead
                            // of Status.
                            case "content":
                                this.getContent();
                                break;
                            case "token":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.Token = reader.Value.ToString();
                                }
                                break;
                            case "package":
                                this.getPackage();
                                break;
                            case "inforelay":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.Inforelay = reader.Value.ToString();
                                }
                                break;
                            case "webrelay":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.Webrelay = reader.Value.ToString();
                                }
                                break;
                            case "searchserver":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.Searchserver = reader.Value.ToString();
                                }
                                break;
                        }
                        break;
                }
            }

            return response;
        }

        /// <summary>
        /// The package name is the text of package, or of its id when package holds the plan's
        /// details.
        /// </summary>
        private void getPackage()
        {
            // A self-closing <package/> has no content and no end tag. Returning here leaves the
            // reader on it, so the main loop's next Read reaches the following node, and Package
            // keeps its value.
            if (reader.IsEmptyElement)
            {
                return;
            }
            // Nodes inside package are deeper than this depth. The loop ends on package's own end
            // tag, which sits at this depth, so the main loop resumes right after it.
            int depth = reader.Depth;
            while (reader.Read() && reader.Depth > depth)
            {
                if (reader.NodeType == XmlNodeType.Text && reader.Depth == depth + 1)
                {
                    // Text directly inside package, as in <package>basic</package>, sits at depth
                    // + 1 and is taken as it is.
                    response.Package = reader.Value.ToString();
                }
                else if (reader.NodeType == XmlNodeType.Element && reader.Name == "id" && reader.Read() && reader.NodeType == XmlNodeType.Text)
                {
                    // Deeper text is taken only from an id child. For
                    // <package><id>7</id><name>Pro</name></package>, id gives "7", and the text of
                    // name, at depth + 2, is skipped. When a package has both direct text and an
                    // id, the one that comes later in the stream wins.
                    response.Package = reader.Value.ToString();
                }
            }
        }

        /// <summary>
        /// Like getServicestate, this method has no depth limit and reads to the end of the stream.
        /// A token here and a top-level token both write Token, and the last one in the stream
        /// wins.
        /// </summary>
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
                                    response.Token = reader.Value.ToString();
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
