using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Specifies which <see cref="Bentley.Serialization.DynamicXmlSerializer"/> to use when converting any
    /// StructEntry(s) to or from XML, if one is not the default.  This attribute should be located on all classes
    /// derived from <see cref="StructEntry"/>.
    /// </summary>
    [AttributeUsageAttribute (AttributeTargets.Class, Inherited = true, AllowMultiple = false)]
    public sealed class XmlSerializerAttribute : Attribute
        {
        /// <summary>
        /// Set once in the constructor and never null after it.
        /// </summary>
        private Type m_xmlSerializerType;

        /// <summary>
        /// Construct a XmlSerializerAttribute used to specify which serializer should be used to convert
        /// any StructEntry.
        /// </summary>
        /// <param name="xmlSerializerType">
        /// Specifies the serializer used to convert any StructEntry(s) to XML.  The type must implement
        /// <see cref="IXmlSerializer"/>
        /// </param>
        public XmlSerializerAttribute (Type xmlSerializerType)
            {
            if (null == xmlSerializerType)
                throw new ArgumentNullException("xmlSerializerType");

            // Throws if not passed a type with the right interface.
            xmlSerializerType.GetInterface("IXmlSerializer");

            m_xmlSerializerType = xmlSerializerType;
            }

        //*Note: Serializer used to be a Field but changing that would change the serialization ID which changes the hashcode for this class.
        /// <summary>
        /// The serializer specified in the constructor.  It is lazy loaded and cached.
        /// </summary>
        public IXmlSerializer Serializer
            {
            // Lazily builds one serializer per type and keeps it in the static cache, so all
            // attributes naming the same type share one instance.
            get
                {
                IXmlSerializer serializer;
                lock (s_Serializers)
                {
                if (s_Serializers.ContainsKey(m_xmlSerializerType))
                    {
                    serializer = s_Serializers[m_xmlSerializerType];
                    }
                else
                    {
                    // Needs a public parameterless constructor; the cast throws if the type does
                    // not implement IXmlSerializer.
                    serializer = (IXmlSerializer)Activator.CreateInstance(m_xmlSerializerType);
                    // The cache is a plain Dictionary, so the lookup and Add run under a lock on it
                    // and only one thread at a time can miss and reach Add.
                    s_Serializers.Add(m_xmlSerializerType, serializer);
                    }
                }

                return serializer;
                }
            }

        /// <summary>
        /// Type of the XmlSerializer specified in the constructor.
        /// </summary>
        public Type XmlSerializerType
            {
            get
                {
                return m_xmlSerializerType;
                }
            }

        /// <summary>
        /// Cached serializer types.  Performance optimization supported by <see cref="Serializer"/>.
        /// </summary>
        private static Dictionary<System.Type, IXmlSerializer> s_Serializers = new Dictionary<Type, IXmlSerializer>();

        /// <summary>
        /// Get <see cref="XmlSerializerAttribute"/> Associated with theType or null (if none)
        /// </summary>
        /// <param name="theType">The type to for which the Attribute is desired.</param>
        /// <returns>The <see cref="XmlSerializerAttribute"/> for theType or null (if there is none).</returns>
        public static XmlSerializerAttribute GetXmlSerializer (Type theType)
            {
            // Goes through TypeDescriptor instead of reflection, so attributes added at runtime by
            // Loader are found too.
            AttributeCollection attributes = TypeDescriptor.GetAttributes(theType);
            if (null != attributes)
                {
                // Returns the first match only; the attribute allows one per class, but more than
                // one could still be added at runtime.
                foreach (Attribute attribute in attributes)
                    {
                    XmlSerializerAttribute xmlSerializer = attribute as XmlSerializerAttribute;
                    if (null != xmlSerializer)
                        return xmlSerializer;
                    }
                }
            return null;
            }

        /// <summary>
        /// Get the string used by <see cref="Bentley.RalmeNo.Formatting.StructEntryXmlSerializer"/> and <see cref="Bentley.RalmeNo.Formatting.ClassEntryXmlSerializer"/> when de-serializing a StructEntry that has been
        /// serialized before IsFrozen was obsoleted (and removed).
        /// </summary>
        public static string ObsoletedIsFrozenSerializationCompatibilityString
            {
            get
                {
                // Produces a comma followed by the culture-independent "False" text, the tail that
                // serialized data still carries for a flag that no longer exists.
                return "," + false.ToString();
                }
            }
        }
    }
