// Stand-in for the host's reader of EC schemas from XML text (Bentley.ECObjects.XML.ECSchemaXmlStringReader): as
// ECSchemaXmlStreamReader, from a string.
using System.Xml.Linq;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.XML
{
    public class ECSchemaXmlStringReader
    {
        private readonly string xml;

        public ECSchemaXmlStringReader(string xml)
        {
            this.xml = xml;
        }

        public IECSchema Deserialize()
        {
            return ECSchemaXmlStreamReader.Read(XElement.Parse(xml));
        }
    }
}
