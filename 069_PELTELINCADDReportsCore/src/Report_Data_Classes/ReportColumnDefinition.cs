/*
 * Maps a ReportColumns element: a row range stored as strings plus its Column children. The range
 * defaults to rows 4 to 60 when the attributes are absent.
 */
using System.Xml.Serialization;

namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

[Serializable]
public class ReportColumnDefinition
{
    [XmlAttribute("startRow")]
    public string StartRow { get; set; } = "4";

    [XmlAttribute("endRow")]
    public string EndRow { get; set; } = "60";

    [XmlElement("Column")]
    public List<ReportColumn> Columns { get; set; } = new List<ReportColumn>();
}
