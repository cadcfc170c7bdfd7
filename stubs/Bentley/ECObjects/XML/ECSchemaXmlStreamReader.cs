// Stand-in for the host's reader of EC schemas from XML (Bentley.ECObjects.XML.ECSchemaXmlStreamReader): the form
// ECSchemaXmlStreamWriter writes (schema name, version MM.mm and prefix; classes; properties with type names, a type
// that is no primitive being a class of the schema).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.XML
{
    public class ECSchemaXmlStreamReader : IDisposable
    {
        private readonly Stream stream;

        public ECSchemaXmlStreamReader(Stream stream)
        {
            this.stream = stream;
        }

        public IECSchema Deserialize()
        {
            return Read(XDocument.Load(stream).Root);
        }

        internal static IECSchema Read(XElement root)
        {
            if (root == null || root.Name.LocalName != "ECSchema")
                throw new InvalidDataException("No EC schema");
            string[] version = ((string)root.Attribute("version") ?? "1.0").Split('.');
            ECSchema schema = new ECSchema((string)root.Attribute("schemaName"), int.Parse(version[0], CultureInfo.InvariantCulture),
                version.Length > 1 ? int.Parse(version[1], CultureInfo.InvariantCulture) : 0, (string)root.Attribute("nameSpacePrefix"));
            List<XElement> classElements = Children(root, "ECClass").ToList();
            foreach (XElement classElement in classElements)
            {
                ECClass ecClass = new ECClass((string)classElement.Attribute("typeName"));
                string label = (string)classElement.Attribute("displayLabel");
                if (label != null)
                    ecClass.DisplayLabel = label;
                ecClass.IsDomainClass = !"False".Equals((string)classElement.Attribute("isDomainClass"), StringComparison.OrdinalIgnoreCase);
                ecClass.IsStruct = "True".Equals((string)classElement.Attribute("isStruct"), StringComparison.OrdinalIgnoreCase);
                ecClass.IsCustomAttribute = "True".Equals((string)classElement.Attribute("isCustomAttributeClass"), StringComparison.OrdinalIgnoreCase);
                schema.AddClass(ecClass);
            }
            foreach (XElement classElement in classElements)
            {
                IECClass ecClass = schema[(string)classElement.Attribute("typeName")];
                // Only property elements are read here; BaseClass and custom attribute children
                // are skipped, so base classes and custom attributes, which Bentley's reader
                // attaches, are lost.
                foreach (XElement propertyElement in classElement.Elements())
                {
                    string kind = propertyElement.Name.LocalName;
                    if (kind != "ECProperty" && kind != "ECStructProperty" && kind != "ECArrayProperty")
                        continue;
                    string name = (string)propertyElement.Attribute("propertyName");
                    string typeName = (string)propertyElement.Attribute("typeName");
                    IECType type = Primitive(typeName) ?? (IECType)schema[typeName] ?? new ECPrimitiveType(typeName);
                    ecClass.Add(kind == "ECArrayProperty" ? new ECArrayProperty(name, type) : new ECProperty(name, type));
                }
            }
            return schema;
        }

        private static IEnumerable<XElement> Children(XElement parent, string localName)
        {
            return parent.Elements().Where(e => e.Name.LocalName == localName);
        }

        private static IECType Primitive(string typeName)
        {
            switch (typeName)
            {
                case "string": return ECObjects.StringType;
                case "int": return ECObjects.IntegerType;
                case "double": return ECObjects.DoubleType;
                case "boolean": return ECObjects.BooleanType;
                case "long": return ECObjects.LongType;
                case "dateTime": return ECObjects.DateTimeType;
                case "point3d": return ECObjects.PointType;
                case "binary": return ECObjects.BinaryType;
                default: return null;
            }
        }

        public void Dispose()
        {
            stream.Dispose();
        }
    }
}
