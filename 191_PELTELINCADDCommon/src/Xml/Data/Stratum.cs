/*
 * Represents one soil layer at a given depth, with its elevation type, pattern, description, and
 * USCS and AASHTO codes. Strata are serialized to XML and can be sorted by depth.
 */
using System;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Common.Xml.Data
{
    [Serializable]
    public class Stratum:IComparable<Stratum>
    {
        [XmlAttribute("StratumId")]
        public string StratumId { get; set; } = string.Empty;

        [XmlAttribute("Depth")]
        public Double Depth { get; set; } = Double.NaN;

        [XmlElement("ElevationType")]
        public string ElevationType { get; set; } = string.Empty;

        [XmlElement("SoilPattern")]
        public string SoilPattern { get; set; } = string.Empty;

        [XmlElement("SoilDescription")]
        public string SoilDescription { get; set; } = string.Empty;

        [XmlElement("USCS")]
        public string USCS { get; set; } = string.Empty;

        [XmlElement("AASHTO")]
        public string AASHTO { get; set; } = string.Empty;

        /// <summary>
        /// double.CompareTo places NaN before every number, so strata whose Depth was never set
        /// sort first. The argument must not be null.
        /// </summary>
        public int CompareTo(Stratum b)
        {
            return Depth.CompareTo(b.Depth);
        }
    }
}
