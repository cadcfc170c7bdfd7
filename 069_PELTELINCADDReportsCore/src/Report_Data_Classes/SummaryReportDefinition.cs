/*
 * Maps one SummaryReport element: name and sort order attributes plus PayItems and ReportColumns
 * children. Both children start as empty instances, so the readers can fill them without null
 * checks.
 */
using System.Xml.Serialization;

namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

[Serializable]
public class SummaryReportDefinition
{
    [XmlAttribute("reportName")]
    public string ReportName { get; set; } = "";

    [XmlAttribute("sortOrder")]
    public string SortOrder { get; set; } = "";

    [XmlElement("PayItems")]
    public PayItemDefinition PayItems { get; set; } = new PayItemDefinition();

    [XmlElement("ReportColumns")]
    public ReportColumnDefinition ReportColumns { get; set; } = new ReportColumnDefinition();
}
