using System.Xml;

namespace PELTELIN.ClearELS
{
    /// <summary>
    /// XML reading helper ApplicationData calls.
    /// </summary>
    internal static class XmlHelper
    {
        /// <summary>
        /// The value of the node's attribute of that name; empty text when the node has no such attribute.
        /// </summary>
        internal static string GetAttributeValue(XmlNode parentNode, string attribute_name)
        {
            XmlAttribute attribute = parentNode.Attributes == null ? null : parentNode.Attributes[attribute_name];
            return attribute == null ? "" : attribute.Value;
        }
    }
}
