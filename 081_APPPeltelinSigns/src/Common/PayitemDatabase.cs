using System.Collections.Generic;
using System.Xml.Serialization;

namespace Common
{
    /// <summary>
    /// The pay-item database XML (payitemdb.xml): nested categories of pay items, as the sign
    /// plug-in deserializes it.
    /// </summary>
    [XmlRoot("PayitemDatabase")]
    public class PayitemDatabase
    {
        [XmlElement("Category")]
        public List<Category> Categories { get; set; }
    }
}
