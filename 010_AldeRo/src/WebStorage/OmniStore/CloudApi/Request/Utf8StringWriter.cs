/*
 * Makes an XmlWriter over an in-memory string declare utf-8 rather than utf-16.
 */
using System.IO;
using System.Text;

namespace WebStorage.OmniStore.CloudApi.Request
{
    // Utf8StringWriter extension
    internal class Utf8StringWriter : StringWriter
    {
        public override Encoding Encoding
        {
            get { return Encoding.UTF8; }
        }
    }

}
