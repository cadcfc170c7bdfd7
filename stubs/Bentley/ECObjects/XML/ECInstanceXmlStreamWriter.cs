// Stand-in for the host's EC instance XML writer (Bentley.ECObjects.XML.ECInstanceXmlStreamWriter): an instance as an
// element named after its class, each set value as an element named after its property (struct values nest, array
// values repeat their items as <Item> elements). The layout is the stand-in's own; ECInstanceXmlStreamReader reads it.
using System;
using System.IO;
using System.Text;
using System.Xml;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.XML
{
    public class ECInstanceXmlStreamWriter : IDisposable
    {
        private readonly Stream stream;
        private readonly Encoding encoding;
        private readonly bool closeStream;

        public ECInstanceXmlStreamWriter(Stream stream, Encoding encoding, bool closeStream)
        {
            this.stream = stream;
            this.encoding = encoding;
            this.closeStream = closeStream;
        }

        /// <summary>Written on one line when true; else indented by Indent spaces.</summary>
        public bool Unformatted { get; set; } = true;

        public int Indent { get; set; } = 2;

        public void Serialize(IECInstance instance)
        {
            XmlWriterSettings settings = new XmlWriterSettings
            {
                Encoding = encoding,
                Indent = !Unformatted,
                IndentChars = new string(' ', Indent),
                CloseOutput = false,
            };
            using (XmlWriter writer = XmlWriter.Create(stream, settings))
            {
                writer.WriteStartElement(instance.ClassDefinition.Name);
                foreach (IECProperty property in instance.ClassDefinition)
                    WriteValue(writer, property.Name, instance.GetPropertyValue(property.Name));
                writer.WriteEndElement();
            }
            stream.Flush();
        }

        private static void WriteValue(XmlWriter writer, string name, IECPropertyValue value)
        {
            if (value == null || value.IsNull)
                return;
            IECArrayValue array = value as IECArrayValue;
            IECStructValue structValue = value as IECStructValue;
            writer.WriteStartElement(name);
            if (array != null)
            {
                for (int i = 0; i < array.Count; i++)
                    WriteValue(writer, "Item", array[i]);
            }
            else if (structValue != null)
            {
                IECClass structClass = (IECClass)(value.Property != null ? value.Property.Type : ((Bentley.Host.EC.HostECStructValue)value).StructClass);
                foreach (IECProperty member in structClass)
                    WriteValue(writer, member.Name, structValue[member.Name]);
            }
            else
            {
                writer.WriteString(value.StringValue);
            }
            writer.WriteEndElement();
        }

        public void Dispose()
        {
            if (closeStream)
                stream.Dispose();
        }
    }
}
