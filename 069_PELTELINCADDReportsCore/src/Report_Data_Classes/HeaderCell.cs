/*
 * Maps one HeaderCell XML element, turning its seven attributes into string properties. Both
 * XmlSerializer and the hand-written XDocument reader in SummaryReportDefinitions fill it. Row,
 * column and span values stay as unparsed text.
 */
using System.Xml.Serialization;

namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

[Serializable]
public class HeaderCell
{
    [XmlAttribute("name")]
    public string Name { get; set; } = "";

    [XmlAttribute("title")]
    public string Title { get; set; } = "";

    [XmlAttribute("startRow")]
    public string StartRow { get; set; } = "";

    [XmlAttribute("startColumn")]
    public string StartColumn { get; set; } = "";

    [XmlAttribute("rowSpan")]
    public string RowSpan { get; set; } = "";

    [XmlAttribute("columnSpan")]
    public string ColumnSpan { get; set; } = "";

    [XmlAttribute("textAlignment")]
    public string TextAlignment { get; set; } = "";
}
