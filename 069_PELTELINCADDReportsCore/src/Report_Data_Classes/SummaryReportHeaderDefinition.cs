/*
 * Maps a ReportHeader element to its HeaderCell children, which are listed with no wrapper.
 */
using System.Xml.Serialization;

namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

[Serializable]
public class SummaryReportHeaderDefinition
{
    [XmlElement("HeaderCell")]
    public List<HeaderCell> HeaderCells { get; set; } = new List<HeaderCell>();
}
