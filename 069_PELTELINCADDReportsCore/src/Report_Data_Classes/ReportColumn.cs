/*
 * Maps one Column element of ReportColumns. Include is read as a boolean attribute, while name,
 * data column, width and alignment stay strings. Include stays false when the attribute is absent.
 */
using System.Xml.Serialization;

namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

[Serializable]
public class ReportColumn
{
    [XmlAttribute("include")]
    public bool Include { get; set; } = false;

    [XmlAttribute("name")]
    public string Name { get; set; } = "";

    [XmlAttribute("dataColumn")]
    public string DataColumn { get; set; } = "";

    [XmlAttribute("width")]
    public string Width { get; set; } = "";

    [XmlAttribute("textAlignment")]
    public string TextAlignment { get; set; } = "";
}
