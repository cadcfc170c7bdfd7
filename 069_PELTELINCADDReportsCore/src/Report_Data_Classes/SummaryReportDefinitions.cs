/*
 * Loads and saves the summary report XML rooted at SummaryReports, which holds a ReportHeader and
 * any number of SummaryReport elements. There are two routes. One is the XmlSerializer pair, which
 * relies on the attribute mappings on the data classes and keeps property defaults for absent
 * attributes. The other is a set of LINQ to XML readers that walk the same element and attribute
 * names by hand and need every listed attribute and child present. The static methods share no
 * state, and each call reopens the file.
 */
using System.Xml.Linq;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

[Serializable]
[XmlRoot("SummaryReports")]
public class SummaryReportDefinitions
{
    [XmlElement("ReportHeader")]
    public SummaryReportHeaderDefinition ReportHeaderDefinition { get; set; } = new SummaryReportHeaderDefinition();

    [XmlElement("SummaryReport")]
    public List<SummaryReportDefinition> ReportDefinitions { get; set; } = new List<SummaryReportDefinition>();

    /// <summary>
    /// Writes the whole object graph through XmlSerializer. StreamWriter creates or overwrites the
    /// file as UTF-8, and the using block flushes and closes it. PayItemNumber values are written
    /// with their padding spaces.
    /// </summary>
    public static void SerializeSummaryReportDefinitions(SummaryReportDefinitions summaryReportDefinitions,
        string outputFilePath)
    {
        var xs = new XmlSerializer(typeof(SummaryReportDefinitions));
        using (TextWriter tw = new StreamWriter(outputFilePath))
        {
            xs.Serialize(tw, summaryReportDefinitions);
        }
    }

    /// <summary>
    /// Returns null instead of throwing when the file does not exist, so callers must check the
    /// result. Malformed XML surfaces as an InvalidOperationException from Deserialize.
    /// </summary>
    public static SummaryReportDefinitions DeserializeSummaryReportDefinitions(string summaryReportDefinitionsFile)
    {
        var serializer = new XmlSerializer(typeof(SummaryReportDefinitions));
        SummaryReportDefinitions summaryReportDefinitions = null;
        var fileInfo = new FileInfo(summaryReportDefinitionsFile);
        if (fileInfo.Exists)
        {
            // FileShare.Read lets other readers open the file while it is being read.
            using var reader =
                new FileStream(summaryReportDefinitionsFile, FileMode.Open, FileAccess.Read, FileShare.Read);
            summaryReportDefinitions = (SummaryReportDefinitions)serializer.Deserialize(reader);
        }

        return summaryReportDefinitions;
    }

    /// <summary>
    /// Collects the HeaderCell children of every ReportHeader found anywhere in the document into
    /// one list, so several ReportHeader elements merge their cells. Each of the seven attributes
    /// must be present: Attribute returns null for a missing one, and reading Value then throws
    /// NullReferenceException.
    /// </summary>
    public static SummaryReportHeaderDefinition GetSummaryReportHeaderDefinition(string summaryReportDefinitionsFile)
    {
        var retval = new SummaryReportHeaderDefinition();

        var doc = XDocument.Load(summaryReportDefinitionsFile);

        var queryHeaders = from item in doc.Descendants("ReportHeader")
            select new { headerCell = item.Elements("HeaderCell") };
        foreach (var headerItem in queryHeaders)
            foreach (var headerCell in headerItem.headerCell)
            {
                var headerCellItem = new HeaderCell();
                headerCellItem.Name = headerCell.Attribute("name").Value;
                headerCellItem.Title = headerCell.Attribute("title").Value;
                headerCellItem.StartRow = headerCell.Attribute("startRow").Value;
                headerCellItem.StartColumn = headerCell.Attribute("startColumn").Value;
                headerCellItem.RowSpan = headerCell.Attribute("rowSpan").Value;
                headerCellItem.ColumnSpan = headerCell.Attribute("columnSpan").Value;
                headerCellItem.TextAlignment = headerCell.Attribute("textAlignment").Value;
                retval.HeaderCells.Add(headerCellItem);
            }

        return retval;
    }

    /// <summary>
    /// Builds the definition set by hand instead of through XmlSerializer. ReportHeaderDefinition
    /// is left empty, because header cells come from GetSummaryReportHeaderDefinition. Each
    /// SummaryReport needs reportName and sortOrder, a PayItems child with groupId and a
    /// ReportColumns child with startRow and endRow. Otherwise the deferred query throws when the
    /// foreach enumerates it.
    /// </summary>
    public static SummaryReportDefinitions GetSummaryReportDefinitions(string summaryReportDefinitionsFile)
    {
        var retval = new SummaryReportDefinitions();

        var doc = XDocument.Load(summaryReportDefinitionsFile);

        var querySummaries = from item in doc.Descendants("SummaryReport")
            select new
            {
                reportName = item.Attribute("reportName").Value,
                sortOrder = item.Attribute("sortOrder").Value,
                groupId = item.Element("PayItems").Attribute("groupId").Value,
                payItems = item.Element("PayItems").Elements("PayItemNumber"),
                startRow = item.Element("ReportColumns").Attribute("startRow").Value,
                endRow = item.Element("ReportColumns").Attribute("endRow").Value,
                reportColumns = item.Element("ReportColumns").Elements("Column")
            };

        foreach (var item in querySummaries)
        {
            var summaryReportDefinition = new SummaryReportDefinition();
            summaryReportDefinition.ReportName = item.reportName;
            summaryReportDefinition.SortOrder = item.sortOrder;
            summaryReportDefinition.PayItems.GroupId = item.groupId;
            summaryReportDefinition.ReportColumns.StartRow = item.startRow;
            summaryReportDefinition.ReportColumns.EndRow = item.endRow;
            // Empty PayItemNumber elements are skipped before summarized is read, so blank
            // placeholders need no attribute. Non-empty ones need summarized set to true or false
            // in any letter case, or Convert.ToBoolean throws FormatException.
            foreach (var payItem in item.payItems)
                if (!string.IsNullOrEmpty(payItem.Value))
                {
                    var payItemItem = new PayItemNumber
                    {
                        Number = payItem.Value,
                        Summarized = Convert.ToBoolean(payItem.Attribute("summarized").Value)
                    };
                    summaryReportDefinition.PayItems.PayItemNumbers.Add(payItemItem);
                }

            foreach (var reportColumn in item.reportColumns)
            {
                var reportColumnItem = new ReportColumn();
                reportColumnItem.Name = reportColumn.Attribute("name").Value;
                reportColumnItem.DataColumn = reportColumn.Attribute("dataColumn").Value;
                reportColumnItem.Width = reportColumn.Attribute("width").Value;
                reportColumnItem.TextAlignment = reportColumn.Attribute("textAlignment").Value;
                // Convert.ToBoolean accepts "true" or "True" and throws on other text, unlike the
                // exact "true" test in GetSummaryReportDefinition.
                reportColumnItem.Include = Convert.ToBoolean(reportColumn.Attribute("include").Value);
                summaryReportDefinition.ReportColumns.Columns.Add(reportColumnItem);
            }

            retval.ReportDefinitions.Add(summaryReportDefinition);
        }

        return retval;
    }

    /// <summary>
    /// Matches reportName by exact, case-sensitive equality. With no match it returns a fresh
    /// definition with an empty name and the default 4 to 60 row range, not null. If several
    /// reports share the name, the scalar fields end with the last match's values, while pay items
    /// and columns from all matches accumulate.
    /// </summary>
    public static SummaryReportDefinition GetSummaryReportDefinition(string reportName,
        string summaryReportDefinitionsFile)
    {
        var doc = XDocument.Load(summaryReportDefinitionsFile);

        var querySummaries = from item in doc.Descendants("SummaryReport")
            where item.Attribute("reportName").Value.ToString() == reportName
            select new
            {
                reportName = item.Attribute("reportName").Value,
                sortOrder = item.Attribute("sortOrder").Value,
                groupId = item.Element("PayItems").Attribute("groupId").Value,
                payItems = item.Element("PayItems").Elements("PayItemNumber"),
                startRow = item.Element("ReportColumns").Attribute("startRow").Value,
                endRow = item.Element("ReportColumns").Attribute("endRow").Value,
                reportColumns = item.Element("ReportColumns").Elements("Column")
            };

        var retval = new SummaryReportDefinition();
        foreach (var item in querySummaries)
        {
            retval.ReportName = item.reportName;
            retval.SortOrder = item.sortOrder;
            retval.PayItems.GroupId = item.groupId;
            retval.ReportColumns.StartRow = item.startRow;
            retval.ReportColumns.EndRow = item.endRow;
            foreach (var payItem in item.payItems)
                if (!string.IsNullOrEmpty(payItem.Value))
                {
                    var payItemItem = new PayItemNumber
                    {
                        Number = payItem.Value,
                        Summarized = Convert.ToBoolean(payItem.Attribute("summarized").Value)
                    };
                    retval.PayItems.PayItemNumbers.Add(payItemItem);
                }

            foreach (var reportColumn in item.reportColumns)
            {
                var reportColumnItem = new ReportColumn();
                reportColumnItem.Name = reportColumn.Attribute("name").Value;
                reportColumnItem.DataColumn = reportColumn.Attribute("dataColumn").Value;
                reportColumnItem.Width = reportColumn.Attribute("width").Value;
                reportColumnItem.TextAlignment = reportColumn.Attribute("textAlignment").Value;
                // Only the exact text "true" sets Include. "True", "1" or any other value leaves
                // it false without an exception.
                if (reportColumn.Attribute("include").Value == "true") reportColumnItem.Include = true;
                retval.ReportColumns.Columns.Add(reportColumnItem);
            }
        }

        return retval;
    }
}
