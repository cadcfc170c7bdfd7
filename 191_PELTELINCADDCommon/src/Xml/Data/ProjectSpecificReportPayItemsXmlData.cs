/*
 * Lists the pay item numbers tied to each named summary report, with a flag for whether each one
 * is summarized. The list is read or written as a ProjectSpecificReportPayItems document.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Resources;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Common.Xml.Data
{
    [Serializable]
    [XmlRoot("ProjectSpecificReportPayItems")]
    public class ProjectSpecificReportPayItemsXmlData
    {
        [XmlElement("SummaryReport")]
        public List<SummaryReport> SummaryReportsList { get; set; } = new List<SummaryReport>();

        public static ProjectSpecificReportPayItemsXmlData DeserializeProjectSpecificPayItems(string filePath)
        {
            XmlSerializer ser = new XmlSerializer(typeof(ProjectSpecificReportPayItemsXmlData));
            ProjectSpecificReportPayItemsXmlData projectSpecificReportPayItemsXmlData = null;
            // A missing file returns null instead of throwing, unlike the other loaders here, so
            // callers must check for null.
            var file = new FileInfo(filePath);
            if (file.Exists)
            {
                // Opening with read-only access allows loading a file the process cannot write to.
                using (FileStream fs = new FileStream(filePath, FileMode.Open, FileAccess.Read))
                {
                    projectSpecificReportPayItemsXmlData = (ProjectSpecificReportPayItemsXmlData)ser.Deserialize(fs);
                }
            }
            return projectSpecificReportPayItemsXmlData;
        }
        public static void SerializeProjectSpecificPayItems(ProjectSpecificReportPayItemsXmlData projectSpecificReportPayItemXmlData, string filePath)
        {
            XmlSerializer ser = new XmlSerializer(typeof(ProjectSpecificReportPayItemsXmlData));
            using (TextWriter writer = new StreamWriter(filePath))
            {
                ser.Serialize(writer, projectSpecificReportPayItemXmlData);
            }
        }
    }
    [Serializable]
    public class SummaryReport
    {
        [XmlAttribute("reportName")]
        public string ReportName { get; set; } = "";
        [XmlElement("PayItem")]
        public List<ProjectSpecificReportPayItem> PayItems { get; set; } = new List<ProjectSpecificReportPayItem>();
    }
    [Serializable]
    public class ProjectSpecificReportPayItem
    {
        /// <summary>
        /// If the summarized attribute is missing, it reads as false.
        /// </summary>
        [XmlAttribute("summarized")]
        public bool Summarized { get; set; }
        /// <summary>
        /// Null by default. A null Number is left out when written and stays null after reading.
        /// </summary>
        [XmlElement("Number")]
        public string Number { get; set; }
    }
}
