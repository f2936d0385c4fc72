/*
 * Holds three timestamp strings and writes them as sibling XML elements into whatever element the
 * caller has open.
 */
using Obsaza.Utility;
using System;
using System.Xml;

namespace WebStorage.OmniStore.CloudApi.Request
{
    public class AttributeTag
    {
        public String creationtime;
        public String lastaccesstime;
        public String lastwritetime;

        public AttributeTag(XmlWriter xmlWriter)
        {
            // One Times.GetTimestamp reading of DateTime.Now is converted to text and copied to
            // all three fields, so they match exactly.
            this.creationtime = Convert.ToString(Times.GetTimestamp(DateTime.Now));
            this.lastaccesstime = this.creationtime;
            this.lastwritetime = this.creationtime;
        }

        public AttributeTag(XmlWriter xmlWriter,String creationtime,String lastaccesstime, string  lastwritetime)
        {
            this.creationtime = creationtime;
            this.lastaccesstime = lastaccesstime;
            this.lastwritetime = lastwritetime;
        }

        /// <summary>
        /// Writes no enclosing element of its own; FolderCreateRequest opens an attribute element
        /// before calling this and closes it afterwards.
        /// </summary>
        public void writeXmlTag(XmlWriter xmlWriter)
        {
            
            xmlWriter.WriteElementString("creationtime", this.creationtime);
            xmlWriter.WriteElementString("lastaccesstime", this.lastaccesstime);
            xmlWriter.WriteElementString("lastwritetime", this.lastwritetime);
        }

    }
}
