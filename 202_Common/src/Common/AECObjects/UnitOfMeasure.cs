using System.Xml.Serialization;

namespace Common.AECObjects
{
    /// <summary>
    /// Units come from an attribute, not element text.
    /// </summary>
    public class UnitOfMeasure
    {
        /// <summary>
        /// Identifier / Unique Code
        /// </summary>
        [XmlAttribute]
        public string units { get; set; }
    }
}
