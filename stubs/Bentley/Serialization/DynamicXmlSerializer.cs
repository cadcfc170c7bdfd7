// Stand-in for the host's XML serializer of objects of any type (Bentley.Serialization.DynamicXmlSerializer): an object
// goes through the first registered custom handler that takes it; without one, nothing handles it.
using System;
using System.Collections.Generic;
using System.Xml;
using Bentley.Collections;

namespace Bentley.Serialization
{
    public static class DynamicXmlSerializer
    {
        public static readonly List<ObjectSerializationHandler> CustomSerializationHandlers = new List<ObjectSerializationHandler>();

        /// <summary>Writes the object through the first handler that takes it; false when none does.</summary>
        public static bool Serialize(XmlWriter xmlWriter, object obj, IExtendedParameters parameters)
        {
            foreach (ObjectSerializationHandler handler in CustomSerializationHandlers)
            {
                if (handler.CanSerialize(obj, parameters))
                {
                    handler.Serialize(xmlWriter, parameters, obj);
                    return true;
                }
            }
            return false;
        }

        /// <summary>Reads an object of the type through the first handler that takes it; null when none does.</summary>
        public static object Deserialize(Type type, XmlReader xmlReader, IExtendedParameters parameters)
        {
            foreach (ObjectSerializationHandler handler in CustomSerializationHandlers)
            {
                if (handler.CanDeserialize(type, xmlReader, parameters))
                    return handler.Deserialize(type, xmlReader, parameters);
            }
            return null;
        }
    }
}
