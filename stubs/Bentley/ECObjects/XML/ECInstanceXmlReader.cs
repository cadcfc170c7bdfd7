// Stand-in for the host's reader of EC instances of one schema (Bentley.ECObjects.XML.ECInstanceXmlReader), for
// 005_BentleyRalmeNoDgn's manipulator preferences: the class is the element's name in the reader's schema.
using System.Xml.Linq;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.XML
{
    public class ECInstanceXmlReader
    {
        private readonly IECSchema schema;

        public ECInstanceXmlReader(IECSchema schema)
        {
            this.schema = schema;
        }

        public IECInstance Deserialize(string xml)
        {
            return ECInstanceXmlStringReader.Deserialize(xml, XElement.Parse(xml), schema, "the reader's schema");
        }
    }
}
