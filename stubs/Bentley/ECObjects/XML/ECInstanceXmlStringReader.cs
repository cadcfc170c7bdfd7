// Stand-in for the host's reader of EC instances from XML text (Bentley.ECObjects.XML.ECInstanceXmlStringReader): the
// class is the root's name in the schema its root names (located through ECObjects.LocateSchema).
using System.IO;
using System.Text;
using System.Xml.Linq;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.XML
{
    public class ECInstanceXmlStringReader
    {
        private readonly string xml;

        public ECInstanceXmlStringReader(string xml)
        {
            this.xml = xml;
        }

        public IECInstance Deserialize()
        {
            XElement root = XElement.Parse(xml);
            string schemaFullName = (string)root.Attribute(ECInstanceXmlStringWriter.SchemaAttribute);
            SchemaFileInfo info = ECObjects.SchemaInfoFromFilePath(schemaFullName ?? "");
            IECSchema schema = ECObjects.LocateSchema(info.SchemaName, info.VersionMajor, info.VersionMinor, SchemaMatchType.Exact, null, null);
            return Deserialize(xml, root, schema, "schema " + schemaFullName);
        }

        /// <summary>The instance of the root's class in schema (named as schemaText where there is none).</summary>
        internal static IECInstance Deserialize(string xml, XElement root, IECSchema schema, string schemaText)
        {
            IECClass ecClass = schema == null ? null : schema[root.Name.LocalName];
            if (ecClass == null)
                throw new InvalidDataException("No class " + root.Name.LocalName + " in " + schemaText);
            using (MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(xml)))
            using (ECInstanceXmlStreamReader reader = new ECInstanceXmlStreamReader(stream))
                return reader.Deserialize(ecClass);
        }
    }
}
