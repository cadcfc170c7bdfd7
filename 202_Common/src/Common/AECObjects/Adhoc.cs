using System.Xml.Serialization;

namespace Common.AECObjects
{
    /// <summary>
    /// Name and value are read from attributes, unlike the catalogue adhoc.
    /// </summary>
    public class Adhoc
    {
        /// <summary>
        /// Name of the adhoc.  So for example,  the name might be PAY or RSCOPE etc
        /// </summary>
        [XmlAttribute]
        public string Name { get; set; }

        /// <summary>
        /// Value of the adhoc.    Currently, 7-0451,  7-0452
        /// </summary>
        [XmlAttribute]
        public string Value { get; set; }
    }
}
