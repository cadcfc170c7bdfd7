// Stand-in for the host's writer of EC schemas as XML (Bentley.ECObjects.XML.ECSchemaXmlStreamWriter): each schema's
// name, version and prefix, its classes and their properties with type names.
using System;
using System.IO;
using System.Xml;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.XML
{
    /// <summary>
    /// Bentley's writer produces ECXML with its namespace and writes array properties as
    /// ECArrayProperty; this stub writes no namespace, writes every property as ECProperty, and
    /// omits display labels and class flags, so readers fall back to their defaults.
    /// </summary>
    public class ECSchemaXmlStreamWriter : IDisposable
    {
        private readonly Stream stream;
        private XmlWriter writer;

        public ECSchemaXmlStreamWriter(Stream stream)
        {
            this.stream = stream;
        }

        /// <summary>Written without indentation when set before the first schema.</summary>
        public bool Unformatted { get; set; }

        public void Serialize(IECSchema schema)
        {
            Write(schema);
        }

        public void Write(IECSchema schema)
        {
            if (writer == null)
                writer = XmlWriter.Create(stream, new XmlWriterSettings { Indent = !Unformatted });
            writer.WriteStartElement("ECSchema");
            writer.WriteAttributeString("schemaName", schema.Name);
            writer.WriteAttributeString("version", schema.VersionMajor.ToString("00") + "." + schema.VersionMinor.ToString("00"));
            writer.WriteAttributeString("nameSpacePrefix", schema.NamespacePrefix ?? "");
            foreach (IECClass ecClass in schema.GetClasses())
            {
                writer.WriteStartElement("ECClass");
                writer.WriteAttributeString("typeName", ecClass.Name);
                foreach (IECProperty property in ecClass)
                {
                    writer.WriteStartElement("ECProperty");
                    writer.WriteAttributeString("propertyName", property.Name);
                    writer.WriteAttributeString("typeName", property.Type == null ? "" : property.Type.Name);
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
            writer.Flush();
        }

        public void Close()
        {
            if (writer != null)
                writer.Close();
            stream.Close();
        }

        public void Dispose()
        {
            Close();
        }
    }
}
