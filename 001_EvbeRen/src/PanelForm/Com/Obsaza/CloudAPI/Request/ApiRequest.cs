/*
 * Base of the request builders; WriteTag writes one element holding a text value.
 */
using System.Xml;

namespace PanelForm.Com.Obsaza.CloudAPI.Request
{
    public class ApiRequest
    {
        protected void WriteTag(XmlWriter writer, string name, string value)
        {
            writer.WriteElementString(name, value);
        }
    }
}
