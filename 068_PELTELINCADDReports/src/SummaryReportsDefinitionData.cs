/*
 * Builds the list of available summary report names from the master XML file, adding one entry per
 * SummaryReport element in document order and keeping nothing else from each element.
 */
using System.IO;
using System.Linq;
using System.Xml.Linq;
using System.Collections.Generic;

namespace PELTELIN.CADD.Reports
{
    public class SummaryReportsDefinitionData
    {
        /// <summary>
        /// The master file ships in the Data folder beside this library.
        /// </summary>
        public static SummaryReportsDefinitionData GetSummaryReportDefinitions()
        {
            SummaryReportsDefinitionData returnSummaryReportsDefinitionData = new SummaryReportsDefinitionData();

            // The path is built from the assembly's own location rather than the working
            // directory, so the lookup does not depend on where the host process was started.
            XDocument xDocument = XDocument.Load(Path.Combine(Path.GetDirectoryName(typeof(SummaryReportsDefinitionData).Assembly.Location), "Data", "SummaryReportsMaster.xml"));

            var summaryReports = from item in xDocument.Descendants("SummaryReport")
                                 select item;

            foreach (var summaryReportsItem in summaryReports)
            {
                SummaryReportDefinitionData summaryReportDefinitionData = new SummaryReportDefinitionData();
                // A SummaryReport element without a name attribute throws NullReferenceException,
                // and a file with no such elements yields an empty list.
                summaryReportDefinitionData.Name = summaryReportsItem.Attribute("name").Value;

                returnSummaryReportsDefinitionData.SummaryReportDefinitions.Add(summaryReportDefinitionData);
            }
            return returnSummaryReportsDefinitionData;
        }

        public List<SummaryReportDefinitionData> SummaryReportDefinitions { get; set; } = new List<SummaryReportDefinitionData>();
    }

    public class SummaryReportDefinitionData
    {
        public string Name { get; set; } = "";
    }
}
