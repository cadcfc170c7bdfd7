/*
 * Reads a connect summary table definition from an XML file into a ConnectTableDefinitionData that
 * holds a report name, a spreadsheet type and an ordered list of column name and description
 * pairs. Each call loads the file again and builds a new result, sharing no state between calls.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using System.Collections.Generic;

namespace PELTELIN.CADD.Reports
{
    public class ConnectTableDefinitionDataLoader
    {
        public static ConnectTableDefinitionData GetConnectTableDefinitionData(string templateDefinitionFileName)
        {
            ConnectTableDefinitionData returnConnectTableDefinitionData = new ConnectTableDefinitionData();

            XDocument xDocument = XDocument.Load(templateDefinitionFileName);

            // The query is lazy, so a missing reportName attribute or SpreadsheetType element
            // throws NullReferenceException only when the foreach below enumerates it, and a
            // missing Columns element throws once its children are read.
            var connect = from item in xDocument.Descendants("ConnectSummaryTableDefinition")
                           select new
                           {
                               reportName = item.Attribute("reportName").Value,
                               spreadsheetType = item.Element("SpreadsheetType").Value,
                               columns = item.Element("Columns")
                           };

            foreach (var item in connect)
            {
                // If the file has several definitions, the last one's name and type win while the
                // columns from all of them add up in document order; if it has none, the empty
                // defaults are returned.
                returnConnectTableDefinitionData.ReportName = item.reportName;
                returnConnectTableDefinitionData.SpreadsheetType = item.spreadsheetType;

                // Every child element of Columns counts as a column whatever its tag, and each one
                // needs both a name and a description attribute.
                foreach (var columnItem in item.columns.Elements())
                {
                    ConnectTableColumnData connectTableColumnData = new ConnectTableColumnData();
                    connectTableColumnData.Name = columnItem.Attribute("name").Value;
                    connectTableColumnData.Description = columnItem.Attribute("description").Value;

                    returnConnectTableDefinitionData.ConnectTableColumnDataList.Add(connectTableColumnData);
                }
            }

            return returnConnectTableDefinitionData;
        }
    }

    public class ConnectTableDefinitionData
    {
        public string ReportName { get; set; } = "";
        public string SpreadsheetType { get; set; } = "";
        public List<ConnectTableColumnData> ConnectTableColumnDataList { get; set; } = new List<ConnectTableColumnData>();
    }

    public class ConnectTableColumnData
    {
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
    }
}
