/*
 * Parses a user-state reply into a GetUserStateResponse. The outer loop stores the status text,
 * and a servicestate element hands the same reader to getServicestate, which stores the serviceid
 * and userstate text. Both loops advance the shared reader field, so the point where
 * getServicestate stops decides what the outer loop can still see.
 */
using System.IO;
using System.Xml;
using PanelForm.Com.Obsaza.CloudAPI.Response;

namespace PanelForm.Com.Obsaza.CloudAPI.Sax
{
    public class GetUserStateSax : BaseXmlReader
    {
        private GetUserStateResponse response = new GetUserStateResponse();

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

                            case "servicestate":
                                this.getServicestate();
                                break;

                        }
                        break;
                }
            }

            return response;
        }

        /// <summary>
        /// Has no depth limit and keeps reading until the end of the stream, so after servicestate
        /// the outer loop's next Read returns false. A status element that comes after servicestate
        /// is therefore not stored. A serviceid or userstate that comes later is stored, even
        /// outside servicestate.
        /// </summary>
        private void getServicestate()
        {
            while (reader.Read())
            {
                switch (reader.NodeType)
                {
                    case XmlNodeType.Element:
                        string name = reader.Name;
                        switch (name)
                        {
                            case "serviceid":
                                // Follows the same text-only rule as the outer loop: an empty or
                                // nested element leaves the field at "".
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.serviceid = reader.Value.ToString();
                                }
                                break;

                            case "userstate":
                                if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                {
                                    response.userstate = reader.Value.ToString();
                                }
                                break;
                        }

                        break;
                }
            }
        }
    }
}
