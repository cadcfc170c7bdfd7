/*
 * Records one lab test over a depth interval for XML serialization: sample type, sample number,
 * seven sample values and any custom label/value pairs. Tests sort by start depth.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Common.Xml.Data
{
    [Serializable]
    public class LabTest: IComparable<LabTest>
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
        [XmlElement("CustomLabels")]
        public List<BoreHoleCustomLabel> CustomLabels { get; set; } = new List<BoreHoleCustomLabel>();

        /// <summary>
        /// Depths are compared as culture-sensitive text rather than numbers, so "10" sorts before
        /// "9". The argument must not be null, because its StartDepth is read directly.
        /// </summary>
        public int CompareTo(LabTest b)
        {
            return StartDepth.CompareTo(b.StartDepth);
        }
    }

    [Serializable]
    public class BoreHoleCustomLabel
    {
        /// <summary>
        /// Each custom label pairs a caption with its value as two child elements.
        /// </summary>
        [XmlElement("Label")]
        public string Label { get; set; } = string.Empty;
        [XmlElement("Value")]
        public string Value { get; set; } = string.Empty;
    }
}
