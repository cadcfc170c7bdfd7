using System.Linq;
using System.Xml.Linq;
using System.Collections.Generic;

namespace PELTELIN.CADD.Reports
{
    public class SummaryReportsDefinitionData
    {
        /// <summary>
        /// The master file path is fixed, so this fails with a file or directory exception on any
        /// machine without that exact path.
        /// </summary>
        public static SummaryReportsDefinitionData GetSummaryReportDefinitions()
        {
            SummaryReportsDefinitionData returnSummaryReportsDefinitionData = new SummaryReportsDefinitionData();

            XDocument xDocument = XDocument.Load(@"D:\Source Code\PELTELIN\CADD\Reports\PELTELIN CADD Reports Library\SummaryReportsMaster.xml");

            var summaryReports = from item in xDocument.Descendants("SummaryReport")
                                 select item;

            // Report names keep document order and duplicates are kept, since nothing here checks
            // for them.
            foreach (var summaryReportsItem in summaryReports)
            {
                SummaryReportDefinitionData summaryReportDefinitionData = new SummaryReportDefinitionData();
                summaryReportDefinitionData.Name = summaryReportsItem.Attribute("name").Value;

                returnSummaryReportsDefinitionData.SummaryReportDefinitions.Add(summaryReportDefinitionData);
            }
            return returnSummaryReportsDefinitionData;
        }

        /// <summary>
        /// Stays empty, not null, when the master file holds no SummaryReport elements.
        /// </summary>
        public List<SummaryReportDefinitionData> SummaryReportDefinitions { get; set; } = new List<SummaryReportDefinitionData>();
    }

    public class SummaryReportDefinitionData
    {
        public string Name { get; set; } = "";
    }
}
