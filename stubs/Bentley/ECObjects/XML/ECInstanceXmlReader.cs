// Stand-in for the host's reader of EC instances of one schema (Bentley.ECObjects.XML.ECInstanceXmlReader), for
// 005_BentleyRalmeNoDgn's manipulator preferences: the class is the element's name in the reader's schema.
using System.IO;
using System.Text;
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
            XElement root = XElement.Parse(xml);
            IECClass ecClass = schema == null ? null : schema[root.Name.LocalName];
            if (ecClass == null)
                throw new InvalidDataException("No class " + root.Name.LocalName + " in the reader's schema");
            using (MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(xml)))
            using (ECInstanceXmlStreamReader reader = new ECInstanceXmlStreamReader(stream))
                return reader.Deserialize(ecClass);
        }
    }
}
