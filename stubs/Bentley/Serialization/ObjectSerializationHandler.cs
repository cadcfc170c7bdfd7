// Stand-in for the host's custom XML serialization handler (Bentley.Serialization.ObjectSerializationHandler): a handler
// says which objects and types it takes and writes and reads them.
using System;
using System.Xml;
using Bentley.Collections;

namespace Bentley.Serialization
{
    public abstract class ObjectSerializationHandler
    {
        public abstract bool CanSerialize(object obj, IExtendedParameters parameters);
        public abstract bool CanDeserialize(Type type, XmlReader xmlReader, IExtendedParameters parameters);
        public abstract void Serialize(XmlWriter xmlWriter, IExtendedParameters parameters, object obj);
        public abstract object Deserialize(Type type, XmlReader xmlReader, IExtendedParameters parameters);
    }
}
