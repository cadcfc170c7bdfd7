// Stand-in for the host's writer of EC instances to XML text (Bentley.ECObjects.XML.ECInstanceXmlStringWriter): the
// instance as ECInstanceXmlStreamWriter writes it, its root naming the schema (full name) so the text can be read back
// without knowing the class; a single value as its XML text.
using System.IO;
using System.Text;
using System.Xml.Linq;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.XML
{
    public class ECInstanceXmlStringWriter
    {
        public const string SchemaAttribute = "ecSchema";

        public string Serialize(IECInstance instance)
        {
            using (MemoryStream stream = new MemoryStream())
            {
                using (ECInstanceXmlStreamWriter writer = new ECInstanceXmlStreamWriter(stream, new UTF8Encoding(false), false))
                    writer.Serialize(instance);
                XDocument document = XDocument.Parse(Encoding.UTF8.GetString(stream.ToArray()));
                if (instance.ClassDefinition.Schema != null)
                    document.Root.SetAttributeValue(SchemaAttribute, instance.ClassDefinition.Schema.FullName);
                return document.Root.ToString(SaveOptions.DisableFormatting);
            }
        }

        /// <summary>The value's XML text; empty for a null value.</summary>
        public string SerializePropertyValue(IECPropertyValue value)
        {
            return value == null || value.IsNull ? "" : value.XmlStringValue ?? "";
        }
    }
}
