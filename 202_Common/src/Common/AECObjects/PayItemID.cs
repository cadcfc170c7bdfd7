/*
 * Pairs a pay item's ID string with a type string.
 */
using System.Xml.Serialization;

namespace Common.AECObjects
{
    public class PayItemID
    {
        public string ID { get; set; }

        public string Type { get; set; }
    }
}
