using System;
using System.Xml;
using System.Linq;

using BRIVABEX.Helpers;

namespace APP.Documents
{
    /// <summary>
    /// Base class for implementation of serialization/deserialization of
    /// data inside xml documents
    /// </summary>
    public class BaseXmlObject
    {
        public BaseXmlObject()
        {
        }

        /// <summary>
        /// Create a new object of the given type from the xml document following
        /// the attribute of the object class to map the attribute to
        /// xml document
        /// </summary>
        protected static object Create(string xml, Type object_type)
        {
            // Only the parse step is guarded here; errors raised inside XmlHelper.Deserialize pass
            // to the caller.
            XmlDocument xmldoc = new XmlDocument();
            try
            {
                xmldoc.LoadXml(xml);
            }
            catch
            {
                // Malformed text gives null instead of an exception, so callers must check for
                // null.
                return null; // failed to open xml document
            }
            return XmlHelper.Deserialize(xmldoc, object_type);
        }

        /// <summary>
        /// The already-parsed document goes straight to XmlHelper.Deserialize with no guard of its
        /// own.
        /// </summary>
        protected static object Create(XmlDocument xmldoc, Type object_type)
        {
            return XmlHelper.Deserialize(xmldoc, object_type);
        }

        protected static object CreateFromFile(string fullpath, System.Type object_type)
        {
            return XmlHelper.Deserialize(fullpath, object_type);
        }

        /// <summary>
        /// Get the XML document representing the current object using the attribute of the
        /// current object to get the format of the XML document
        /// </summary>
        public string GetXml()
        {
            try
            {
                // GetType() gives the runtime type, so a subclass is serialized with its own
                // attributes, not the base class mapping.
                XmlDocument xmldoc = XmlHelper.Serialize(this, this.GetType());
                return xmldoc.OuterXml;
            }
            catch
            {
                // An empty string stands for any serialization failure, so it cannot be told apart
                // from other errors.
                return ""; // failed to serialize the object
            }
        }

        /// <summary>
        /// Get the XML Document representing the current object using the attributes of the current 
        /// class to get the format of the xml document
        /// </summary>
        public XmlDocument GetXmlDocument()
        {
            try
            {
                return XmlHelper.Serialize(this, this.GetType());
            }
            catch
            {
                return null; // failed to serialize the object
            }
        }

        /// <summary>
        /// Null means either that serialization failed, that the xpath was invalid, or that no node
        /// matched.
        /// </summary>
        public XmlNode GetXmlNode(string xpath)
        {
            XmlDocument xmldoc = GetXmlDocument();
            if (xmldoc == null)
            {
                return null;
            }

            try
            {
                return xmldoc.SelectSingleNode(xpath);
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Unlike GetXml, serialization and file errors are not caught here and reach the caller.
        /// </summary>
        public void Save(string fullpath)
        {
            XmlDocument xmldoc = XmlHelper.Serialize(this, this.GetType());
            xmldoc.Save(fullpath);
        }


    }
}
