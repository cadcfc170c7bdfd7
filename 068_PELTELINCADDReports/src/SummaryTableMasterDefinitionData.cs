/*
 * Loads a summary table layout from an XML master file: an overall row range and, for each column,
 * its cell range, title text, title location and data column. Every value is kept as the raw
 * attribute or element string, so callers must parse row and column numbers themselves. Each call
 * builds a new result and shares no state.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using System.Collections.Generic;

namespace PELTELIN.CADD.Reports
{
    public class SummaryTableMasterDefinitionData
    {
        public static SummaryTableMasterDefinitionData GetSummaryTableMasterDefinition(string masterDefinitionFile)
        {
            SummaryTableMasterDefinitionData returnSummaryTableMasterDefinitionData = new SummaryTableMasterDefinitionData();

            XDocument xDocument = XDocument.Load(masterDefinitionFile);

            // Columns is read three times for each master: the overall row range comes from
            // attributes on Columns itself and the column entries come from its children. Because
            // the query is lazy, a missing Columns element or row attribute throws
            // NullReferenceException inside the foreach.
            var summaryTableDefinitionMaster = from item in xDocument.Descendants("SummaryTableMaster")
                          select new
                          {
                              startRow = item.Element("Columns").Attribute("startRow").Value,
                              endRow = item.Element("Columns").Attribute("endRow").Value,
                              columns = item.Element("Columns")
                          };

            foreach (var item in summaryTableDefinitionMaster)
            {
                // With several SummaryTableMaster elements, the last one's row range overwrites
                // the earlier ones while the columns from all of them are appended together.
                returnSummaryTableMasterDefinitionData.StartRow = item.startRow;
                returnSummaryTableMasterDefinitionData.EndRow = item.endRow;

                foreach (var columnItem in item.columns.Elements())
                {
                    SummaryTableMasterColumnData summaryTableMasterColumnData = new SummaryTableMasterColumnData();
                    // Each column child needs all five attributes and the Title, TitleLocation and
                    // DataColumn elements, and any one of them missing throws
                    // NullReferenceException. Element Value joins all nested text, so <Title>Pipe
                    // <b>Size</b></Title> gives "Pipe Size".
                    summaryTableMasterColumnData.Name = columnItem.Attribute("name").Value;
                    summaryTableMasterColumnData.StartRow = columnItem.Attribute("startRow").Value;
                    summaryTableMasterColumnData.EndRow = columnItem.Attribute("endRow").Value;
                    summaryTableMasterColumnData.StartColumn = columnItem.Attribute("startColumn").Value;
                    summaryTableMasterColumnData.EndColumn = columnItem.Attribute("endColumn").Value;
                    summaryTableMasterColumnData.Title = columnItem.Element("Title").Value;
                    summaryTableMasterColumnData.TitleLocation = columnItem.Element("TitleLocation").Value;
                    summaryTableMasterColumnData.DataColumn = columnItem.Element("DataColumn").Value;

                    returnSummaryTableMasterDefinitionData.Columns.Add(summaryTableMasterColumnData);
                }
            }

            return returnSummaryTableMasterDefinitionData;
        }

        /// <summary>
        /// These stay empty strings when the file contains no SummaryTableMaster element.
        /// </summary>
        public string StartRow { get; set; } = "";
        public string EndRow { get; set; } = "";

        public List<SummaryTableMasterColumnData> Columns { get; set; } = new List<SummaryTableMasterColumnData>();
    }

    public class SummaryTableMasterColumnData
    {
        public string Name { get; set; } = "";
        public string StartRow { get; set; } = "";
        public string EndRow { get; set; } = "";
        public string StartColumn { get; set; } = "";
        public string EndColumn { get; set; } = "";
        public string Title { get; set; } = "";
        public string TitleLocation { get; set; } = "";
        public string DataColumn { get; set; } = "";
    }
}
