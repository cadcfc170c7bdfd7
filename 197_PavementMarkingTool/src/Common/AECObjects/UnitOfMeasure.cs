/*
 * Maps the units attribute of a UnitOfMeasure element to a string.
 */
using System.Xml.Serialization;

namespace Common.AECObjects
{
    public class UnitOfMeasure
    {
        [XmlAttribute]
        public string units { get; set; }
    }
}
