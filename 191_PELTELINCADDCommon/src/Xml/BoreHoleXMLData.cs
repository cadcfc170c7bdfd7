/*
 * Serializable data classes that hold one borehole's records for XML: a location given entirely as
 * strings, blow counts and strata placed by a numeric Depth, and lab tests placed by a text
 * StartDepth with any number of label and value pairs. BlowCount, Stratum and LabTest implement
 * IComparable, so sorting a list of them orders the entries by their depth field.
 */
#region Using Directives

using System;
using System.Xml.Serialization;
using System.Collections.Generic;

#endregion

namespace PELTELIN.CADD.Common.Xml
{
    [Serializable]
    public class BoreHoleLocation
    {
        /// <summary>
        /// Every string defaults to empty rather than null, so the serializer writes each location
        /// element, as an empty element when unset.
        /// </summary>
        [XmlElement("Elevation")]
        public string Elevation { get; set; } = string.Empty;

        [XmlElement("StatePlaneZone")]
        public string StatePlaneZone { get; set; } = string.Empty;

        [XmlElement("VerticalDatum")]
        public string VerticalDatum { get; set; } = string.Empty;

        [XmlElement("Easting")]
        public string Easting { get; set; } = string.Empty;

        [XmlElement("Northing")]
        public string Northing { get; set; } = string.Empty;

        [XmlElement("Latitude")]
        public string Latitude { get; set; } = string.Empty;

        [XmlElement("Longitude")]
        public string Longitude { get; set; } = string.Empty;
    }

    [Serializable]
    public class BlowCount : IComparable<BlowCount>
    {
        /// <summary>
        /// NaN marks a depth never set; it is written as the text NaN, and double.CompareTo places
        /// NaN before every number, so unset entries sort first.
        /// </summary>
        [XmlAttribute("Depth")]
        public double Depth { get; set; } = double.NaN;

        [XmlAttribute("Count")]
        public string Count { get; set; } = string.Empty;

        /// <summary>
        /// The argument must not be null, since its Depth is read directly; equal depths compare as
        /// 0, so their relative order after List.Sort is not fixed.
        /// </summary>
        public int CompareTo(BlowCount b)
        {
            return this.Depth.CompareTo(b.Depth);
        }
    }

    [Serializable]
    public class Stratum : IComparable<Stratum>
    {
        [XmlAttribute("StratumId")]
        public string StratumId { get; set; } = string.Empty;

        [XmlAttribute("Depth")]
        public double Depth { get; set; } = double.NaN;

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

        public int CompareTo(Stratum b)
        {
            return this.Depth.CompareTo(b.Depth);
        }
    }

    [Serializable]
    public class LabTest : IComparable<LabTest>
    {
        [XmlAttribute("StartDepth")]
        public string StartDepth { get; set; } = string.Empty;

        [XmlAttribute("EndDepth")]
        public string EndDepth { get; set; } = string.Empty;

        [XmlElement("SampleType")]
        public string SampleType { get; set; } = string.Empty;

        [XmlElement("SampleNumber")]
        public string SampleNumber { get; set; } = string.Empty;

        [XmlElement("Sample1")]
        public string Sample1 { get; set; } = string.Empty;

        [XmlElement("Sample2")]
        public string Sample2 { get; set; } = string.Empty;

        [XmlElement("Sample3")]
        public string Sample3 { get; set; } = string.Empty;

        [XmlElement("Sample4")]
        public string Sample4 { get; set; } = string.Empty;

        [XmlElement("Sample5")]
        public string Sample5 { get; set; } = string.Empty;

        [XmlElement("Sample6")]
        public string Sample6 { get; set; } = string.Empty;

        [XmlElement("Sample7")]
        public string Sample7 { get; set; } = string.Empty;

        /// <summary>
        /// XmlElement on a list writes each label as its own CustomLabels element directly inside
        /// the lab test, with no wrapping element.
        /// </summary>
        [XmlElement("CustomLabels")]
        public List<BoreHoleCustomLabel> CustomLabels { get; set; } = new List<BoreHoleCustomLabel>();

        /// <summary>
        /// StartDepth is compared as text with the current culture's string comparison, not as a
        /// number, so "10" sorts before "9"; b must not be null.
        /// </summary>
        public int CompareTo(LabTest b)
        {
            return this.StartDepth.CompareTo(b.StartDepth);
        }
    }

    [Serializable]
    public class BoreHoleCustomLabel
    {
        [XmlElement("Label")]
        public string Label { get; set; } = string.Empty;

        [XmlElement("Value")]
        public string Value { get; set; } = string.Empty;
    }
}
