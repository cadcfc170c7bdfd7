/*
 * Reads and writes a pay item list grouped into summary reports: the root holds repeated
 * SummaryReport elements, each with a reportName attribute and repeated PayItem elements. Loading
 * returns null when the file is absent, so callers must check the result before use.
 */
#region Using Directives

using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Collections.Generic;

#endregion

namespace PELTELIN.CADD.Common.Xml
{
    [Serializable]
    [XmlRoot("ProjectSpecificReportPayItems")]
    public class ProjectSpecificReportPayItemsData
    {
        #region Properties

        /// <summary>
        /// With XmlElement on the list, reports sit directly under the root with no wrapping
        /// element; an empty list writes only the root.
        /// </summary>
        [XmlElement("SummaryReport")]
        public List<SummaryReport> SummaryReportsList { get; set; } = new List<SummaryReport>();

        #endregion

        #region Methods

        /// <summary>
        /// Serialize ProjectSpecificPayItem Data
        /// </summary>
        public static void SerializeProjectSpecificPayItems(ProjectSpecificReportPayItemsData projectSpecificPayItemData, string outputFilePath)
        {
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(ProjectSpecificReportPayItemsData));

            // Creates or overwrites outputFilePath; the writer is disposed, flushing the file,
            // before the method returns.
            using (TextWriter textWriter = new StreamWriter(outputFilePath))
            {
                xmlSerializer.Serialize(textWriter, projectSpecificPayItemData);
            }
        }

        /// <summary>
        /// Deserialize ProjectSpecificPayItem Data
        /// </summary>
        public static ProjectSpecificReportPayItemsData DeserializeProjectSpecificPayItems(string projectSpecificPayItemsFile)
        {
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(ProjectSpecificReportPayItemsData));
            ProjectSpecificReportPayItemsData projectSpecificPayItemData = null;

            FileInfo projectSpecificPayItemsFileInfo = new FileInfo(projectSpecificPayItemsFile);

            // A missing file returns null instead of throwing; an existing but malformed file
            // still makes Deserialize throw InvalidOperationException.
            if (projectSpecificPayItemsFileInfo.Exists)
            {
                // Opened read-only with DTDs ignored and no resolver, so no external references
                // are followed.
                using (FileStream fileStream = new FileStream(projectSpecificPayItemsFile, FileMode.Open, FileAccess.Read))
                using (XmlReader xmlReader = XmlReader.Create(fileStream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null }))
                {
                    projectSpecificPayItemData = (ProjectSpecificReportPayItemsData)xmlSerializer.Deserialize(xmlReader);
                }
            }

            return projectSpecificPayItemData;
        }

        #endregion
    }

    [Serializable]
    public class SummaryReport
    {
        #region Properties

        [XmlAttribute("reportName")]
        public string ReportName { get; set; } = "";

        [XmlElement("PayItem")]
        public List<ProjectSpecificReportPayItem> PayItems { get; set; } = new List<ProjectSpecificReportPayItem>();

        #endregion
    }
}
