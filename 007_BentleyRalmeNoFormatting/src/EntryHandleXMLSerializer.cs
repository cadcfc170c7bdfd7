using System;
using System.Xml;

using Bentley.Collections;
using Bentley.Serialization;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Formatting
{
    public class EntryHandleXMLSerializer : ObjectSerializationHandler
    {
        #region implementation
        /// <summary>
        /// Indicates whether this instance can deserialize an object of a given type.
        /// </summary>
        /// <param name="type">The type to serialize.</param>
        /// <param name="xmlReader">The XmlReader.</param>
        /// <param name="parameters">The IExtendedParameters collection.</param>
        public override bool CanDeserialize(Type type, XmlReader xmlReader, IExtendedParameters parameters)
        {
            // Deserialization is chosen only by whether the requested type has an XmlSerializer
            // attribute.
            if (XmlSerializerAttribute.GetXmlSerializer(type) != null)
                return true;

            return false;
        }

        /// <summary>
        /// Indicates whether this instance can serialize the specified object.
        /// </summary>
        /// <param name="obj">The object to serialize.</param>
        /// <param name="parameters">The IExtendedParameters collection.</param>
        public override bool CanSerialize(object obj, IExtendedParameters parameters)
        {
            // Entry handles are always accepted here, even when their entry type has no
            // serializer, in which case Serialize fails.
            if (obj is IEntryHandle<object>)
                return true;
            else
                return XmlSerializerAttribute.GetXmlSerializer(obj.GetType()) != null;
        }

        /// <summary>
        /// Deserializes the specified object.
        /// </summary>
        /// <param name="type">The type of the object to deserialize.</param>
        /// <param name="xmlReader">The XmlReader.</param>
        /// <param name="parameters">The IExtendedParameters collection.</param>
        public override object Deserialize(Type type, XmlReader xmlReader, IExtendedParameters parameters)
        {
            // Only "EntryHandle" elements are read; any other element returns null and the reader
            // is left where it was.
            if (xmlReader.Name == "EntryHandle")
            {
                string stringEntryType = xmlReader.GetAttribute("type");
                string xml = xmlReader.GetAttribute("value");
                // The serializer comes from the requested type; the stored "type" attribute is
                // read but never used.
                XmlSerializerAttribute xmlSerializeAttr = XmlSerializerAttribute.GetXmlSerializer(type);
                object value = xmlSerializeAttr.Serializer.Deserialize(null, xml);
                //Skip the internals of this element.
                xmlReader.ReadOuterXml();
                return value;
            }
            else // This handler is not responsible for deserializing elements that do not belong to its's version.
                return null;
        }

        /// <summary>
        /// Serializes the specified object.
        /// </summary>
        /// <param name="xmlWriter">The XmlWriter.</param>
        /// <param name="obj">The object to serialize.</param>
        /// <param name="parameters">The IExtendedParameters collection.</param>
        public override void Serialize(XmlWriter xmlWriter, IExtendedParameters parameters, object obj)
        {
            XmlSerializerAttribute xmlSerializeAttr = null;
            IEntryHandle<object> ientryHandler = obj as IEntryHandle<object>;
            if (ientryHandler != null)
                xmlSerializeAttr = XmlSerializerAttribute.GetXmlSerializer(ientryHandler.EntryType);
            else
                xmlSerializeAttr = XmlSerializerAttribute.GetXmlSerializer(obj.GetType());

            xmlWriter.WriteStartElement("EntryHandle");
            if (ientryHandler != null)
            {
                xmlWriter.WriteAttributeString("type", ientryHandler.EntryType.AssemblyQualifiedName);
                xmlWriter.WriteAttributeString("value", xmlSerializeAttr.Serializer.Serialize(ientryHandler.Entry));
            }
            else
            {
                // Writes the same element shape as the handle branch, so Deserialize reads both
                // the same way.
                xmlWriter.WriteAttributeString("type", obj.GetType().AssemblyQualifiedName);
                xmlWriter.WriteAttributeString("value", xmlSerializeAttr.Serializer.Serialize(obj));
            }
            xmlWriter.WriteEndElement();
        }
        #endregion
    }
}
