/*
 * Builds summary table definitions from an XML template file and, in the two expanded variants,
 * from cells of an Excel workbook read through EPPlus. Each static method loads the XML, projects
 * every ComputationSummaryBox element into an anonymous record, and copies that record onto one
 * result object. Scalar properties are overwritten for each box, while lists are appended to. So a
 * file with several boxes yields the last box's scalars but the pay items and columns of all
 * boxes. The expanded variants open the workbook once per box and read pay item ids from its first
 * worksheet, at addresses built from XML column text plus an XML row. No state is shared between
 * calls.
 */
using System.Xml.Linq;
using PELTELIN.CADD.Reports.Core.Report_Data_Classes;
using System.IO;
using System;
using System.Linq;
using OfficeOpenXml;

namespace PELTELIN.CADD.Reports.Core.Data_Loaders
{
    /// <summary>
    /// Holds only static methods; each call starts from a new result object, so calls do not affect
    /// one another.
    /// </summary>
    public class SummaryTableDefinitionDataLoader
    {
        /// <summary>
        /// Reads only Worksheet1, the naming settings, the pay item names and the column
        /// definitions; no workbook is opened. If the XML has no ComputationSummaryBox element, the
        /// loop never runs and the freshly constructed object is returned with its initial values.
        /// </summary>
        public static SummaryTableDefinitionData GetSummaryTableDefinitionData(string templateDefinitionFile)
        {
            var summaryTableDefinitionData = new SummaryTableDefinitionData();
            var xDoc = XDocument.Load(templateDefinitionFile);

            // The query is deferred, so it is evaluated by the foreach below. A missing element or
            // attribute gives a null whose Value access throws NullReferenceException there, not
            // at this line. Worksheet2 is not required by this method.
            var xSummaryBoxes = from item in xDoc.Descendants("ComputationSummaryBox")
                select new
                {
                    description = item.Attribute("description").Value,
                    spreadsheetType = item.Element("SpreadsheetType").Value,
                    endRow1 = item.Element("Worksheet1").Attribute("endRow").Value,
                    startRow1 = item.Element("Worksheet1").Attribute("startRow").Value,
                    name1 = item.Element("Worksheet1").Attribute("name").Value,
                    namingName = item.Element("WorksheetNaming").Attribute("name").Value,
                    namingStartSuffix = item.Element("WorksheetNaming").Attribute("startSuffix").Value,
                    payItems = item.Element("PayItems"),
                    summaryTableheader = item.Element("SummaryTableHeader"),
                    columns = item.Element("Columns")
                };

            // Grab data from TemplateDefinition
            foreach (var summaryBox in xSummaryBoxes)
            {
                // These assignments overwrite on each pass, so with several boxes only the last
                // box's values remain.
                summaryTableDefinitionData.Description = summaryBox.description;
                summaryTableDefinitionData.SpreadsheetType = summaryBox.spreadsheetType;
                summaryTableDefinitionData.WorksheetName1 = summaryBox.name1;
                summaryTableDefinitionData.WorksheetStartRow1 = summaryBox.startRow1;
                summaryTableDefinitionData.WorksheetEndRow1 = summaryBox.endRow1;
                summaryTableDefinitionData.WorksheetNamingName = summaryBox.namingName;
                summaryTableDefinitionData.WorksheetNamingStartSuffix = summaryBox.namingStartSuffix;
                // Every child element of PayItems is taken, whatever its element name, and each
                // must carry a name attribute. Ids are appended in document order, and duplicates
                // are kept.
                foreach (var payItem in summaryBox.payItems.Elements())
                {
                    summaryTableDefinitionData.PayItemIdsList.Add(payItem.Attribute("name").Value);
                }
                foreach (var col in summaryBox.columns.Elements())
                {
                    var data = new SummaryTableColumnData
                    {
                        Name = col.Attribute("name").Value,
                        Source = col.Attribute("source").Value
                    };

                    // The comparison is ordinal and case-sensitive, so "adhoc" or "ADHOC" does not
                    // match. For any other source the adhoc attribute is never read and Adhoc
                    // keeps its default.
                    if (data.Source == "Adhoc")
                    {
                        data.Adhoc = col.Attribute("adhoc").Value;
                    }

                    summaryTableDefinitionData.SummaryTableColumnDataList.Add(data);
                }
            }

            return summaryTableDefinitionData;
        }

        /// <summary>
        /// Unlike the method above, pay item ids come from workbook cells rather than from the XML.
        /// The XML supplies only where to look: a comma-separated column list and one row on the
        /// PayItems element. Worksheet2 is also required here.
        /// </summary>
        public static ExpandedSummaryTableDefinitionData GetExpandedSummaryTableDefinitionData(string summaryTableXmlFile, string summaryTableExcelFile)
        {
            var expandedSummaryTableDefinitionData = new ExpandedSummaryTableDefinitionData();
            var xDoc = XDocument.Load(summaryTableXmlFile);

            // All listed elements and attributes, including Worksheet2 and the columns and row
            // attributes of PayItems, must exist. Otherwise the enumeration below throws
            // NullReferenceException.
            var xSummaryBoxes = from item in xDoc.Descendants("ComputationSummaryBox")
                select new
                {
                    description = item.Attribute("description").Value,
                    spreadsheetType = item.Element("SpreadsheetType").Value,
                    endRow1 = item.Element("Worksheet1").Attribute("endRow").Value,
                    startRow1 = item.Element("Worksheet1").Attribute("startRow").Value,
                    name1 = item.Element("Worksheet1").Attribute("name").Value,
                    endRow2 = item.Element("Worksheet2").Attribute("endRow").Value,
                    startRow2 = item.Element("Worksheet2").Attribute("startRow").Value,
                    name2 = item.Element("Worksheet2").Attribute("name").Value,
                    namingName = item.Element("WorksheetNaming").Attribute("name").Value,
                    namingStartSuffix = item.Element("WorksheetNaming").Attribute("startSuffix").Value,
                    payItemColumns = item.Element("PayItems").Attribute("columns").Value,
                    payItemRow = item.Element("PayItems").Attribute("row").Value,
                    columns = item.Element("Columns")
                };

            // Grab data from TemplateDefinition and spreadsheet example
            foreach (var summaryBox in xSummaryBoxes)
            {
                expandedSummaryTableDefinitionData.Description = summaryBox.description;
                expandedSummaryTableDefinitionData.SpreadsheetType = summaryBox.spreadsheetType;
                expandedSummaryTableDefinitionData.WorksheetName1 = summaryBox.name1;
                expandedSummaryTableDefinitionData.WorksheetStartRow1 = summaryBox.startRow1;
                expandedSummaryTableDefinitionData.WorksheetEndRow1 = summaryBox.endRow1;
                expandedSummaryTableDefinitionData.WorksheetName2 = summaryBox.name2;
                expandedSummaryTableDefinitionData.WorksheetStartRow2 = summaryBox.startRow2;
                expandedSummaryTableDefinitionData.WorksheetEndRow2 = summaryBox.endRow2;
                expandedSummaryTableDefinitionData.WorksheetNamingName = summaryBox.namingName;
                expandedSummaryTableDefinitionData.WorksheetNamingStartSuffix = summaryBox.namingStartSuffix;
                
                // The row is kept as text and concatenated directly with each column piece. For
                // example, columns "D,E,F" with row "7" give the addresses D7, E7 and F7.
                var payItemIdRow = summaryBox.payItemRow;
                var aColumns = summaryBox.payItemColumns;
                // Split does not trim, so any spaces around commas stay part of the column text
                // used in the address.
                var columns = aColumns.Split(',');
                var fileData = new FileInfo(summaryTableExcelFile);
                // The workbook is reopened for every box and disposed at the end of the using
                // block. Cells are only read here.
                using (var excelPackageA = new ExcelPackage(fileData))
                {
                    var excelWorkBook = excelPackageA.Workbook;
                    if (excelWorkBook != null)
                    {
                        // A workbook with no worksheets adds no pay items for this box and prints
                        // nothing. Only the first worksheet is ever consulted.
                        if (excelWorkBook.Worksheets.Count > 0)
                        {
                            var worksheet = excelWorkBook.Worksheets.First();
                            for (var i = 0; i < columns.Length; i++)
                            {
                                var address = columns[i] + payItemIdRow;
                                // Value is the raw cell content; ToString below turns it into the
                                // id text. A numeric cell, for example, yields its number as a
                                // string.
                                var value = worksheet.Cells[address].Value;
                                if (value != null)
                                {
                                    var locationData = new PayItemIdLocationData
                                    {
                                        PayItemId = value.ToString(),
                                        Row = payItemIdRow,
                                        Column = columns[i]
                                    };
                                    // Both lists receive the same id in the same order. Because
                                    // they start empty, their indices stay parallel within the
                                    // returned object.
                                    expandedSummaryTableDefinitionData.PayItemIdLocationDataList.Add(locationData);
                                    expandedSummaryTableDefinitionData.PayItemIdsList.Add(value.ToString());
                                }
                                else
                                {
                                    // An empty cell is skipped after printing this line, once per
                                    // empty address. Processing continues with the next column, so
                                    // later ids shift to lower indices.
                                    Console.WriteLine("Example data incorrectly formatted.");
                                }
                            }
                        }
                    }
                }

                // Column definitions are handled exactly as in GetSummaryTableDefinitionData,
                // including the case-sensitive Adhoc check.
                foreach (var col in summaryBox.columns.Elements())
                {
                    var data = new SummaryTableColumnData
                    {
                        Name = col.Attribute("name").Value,
                        Source = col.Attribute("source").Value
                    };

                    if (data.Source == "Adhoc")
                    {
                        data.Adhoc = col.Attribute("adhoc").Value;
                    }
                    expandedSummaryTableDefinitionData.SummaryTableColumnDataList.Add(data);
                }
            }

            return expandedSummaryTableDefinitionData;
        }

        /// <summary>
        /// Each PayItems child gives its own column and adhoc text instead of a single column list.
        /// All of them share the row attribute of the PayItems element. The ids still come from the
        /// first worksheet of the workbook.
        /// </summary>
        public static ExpandedSummaryTableDefinitionData GetExpandedSummaryTableDefinitionData2(string summaryTableXmlFile, string summaryTableExcelFile)
        {
            var expandedSummaryTableDefinitionData = new ExpandedSummaryTableDefinitionData();
            var xDoc = XDocument.Load(summaryTableXmlFile);

            var xSummaryBoxes = from item in xDoc.Descendants("ComputationSummaryBox")
                                select new
                                {
                                    description = item.Attribute("description").Value,
                                    spreadsheetType = item.Element("SpreadsheetType").Value,
                                    endRow1 = item.Element("Worksheet1").Attribute("endRow").Value,
                                    startRow1 = item.Element("Worksheet1").Attribute("startRow").Value,
                                    name1 = item.Element("Worksheet1").Attribute("name").Value,
                                    endRow2 = item.Element("Worksheet2").Attribute("endRow").Value,
                                    startRow2 = item.Element("Worksheet2").Attribute("startRow").Value,
                                    name2 = item.Element("Worksheet2").Attribute("name").Value,
                                    namingName = item.Element("WorksheetNaming").Attribute("name").Value,
                                    namingStartSuffix = item.Element("WorksheetNaming").Attribute("startSuffix").Value,
                                    payItemRow = item.Element("PayItems").Attribute("row").Value,
                                    payItems = item.Element("PayItems"),
                                    columns = item.Element("Columns")
                                };

            // Grab data from TemplateDefinition and spreadsheet example
            foreach (var summaryBox in xSummaryBoxes)
            {
                expandedSummaryTableDefinitionData.Description = summaryBox.description;
                expandedSummaryTableDefinitionData.SpreadsheetType = summaryBox.spreadsheetType;
                expandedSummaryTableDefinitionData.WorksheetName1 = summaryBox.name1;
                expandedSummaryTableDefinitionData.WorksheetStartRow1 = summaryBox.startRow1;
                expandedSummaryTableDefinitionData.WorksheetEndRow1 = summaryBox.endRow1;
                expandedSummaryTableDefinitionData.WorksheetName2 = summaryBox.name2;
                expandedSummaryTableDefinitionData.WorksheetStartRow2 = summaryBox.startRow2;
                expandedSummaryTableDefinitionData.WorksheetEndRow2 = summaryBox.endRow2;
                expandedSummaryTableDefinitionData.WorksheetNamingName = summaryBox.namingName;
                expandedSummaryTableDefinitionData.WorksheetNamingStartSuffix = summaryBox.namingStartSuffix;

                // One row for all pay items; each child's column is appended to it. For example,
                // column "G" with row "3" reads cell G3.
                var payItemIdRow = summaryBox.payItemRow;
                var fileData = new FileInfo(summaryTableExcelFile);
                // As in the method above, the workbook is opened and disposed once per box.
                using (var excelPackageA = new ExcelPackage(fileData))
                {
                    var excelWorkBook = excelPackageA.Workbook;
                    if (excelWorkBook != null)
                    {
                        if (excelWorkBook.Worksheets.Count > 0)
                        {
                            var worksheet = excelWorkBook.Worksheets.First();
                            // Every child of PayItems is read regardless of its element name, and
                            // each must carry both column and adhoc attributes. A missing one
                            // throws NullReferenceException before the cell is read.
                            foreach (var payItem in summaryBox.payItems.Elements())
                            {
                                var column = payItem.Attribute("column").Value;
                                var function = payItem.Attribute("adhoc").Value;
                                var address = column + payItemIdRow;
                                var value = worksheet.Cells[address].Value;
                                // Empty cells are skipped without any message here, unlike
                                // GetExpandedSummaryTableDefinitionData. Their column and adhoc
                                // text are dropped with them.
                                if (value != null)
                                {
                                    // Replace removes every occurrence of "FUNCTION:", not just a
                                    // leading one. For example, "FUNCTION:ABC" becomes "ABC", and
                                    // text without the marker is kept unchanged.
                                    var locationData = new PayItemIdLocationData
                                    {
                                        PayItemId = value.ToString(),
                                        Row = payItemIdRow,
                                        Column = column,
                                        Function = function.Replace("FUNCTION:", "")
                                    };
                                    // The location entry and the plain id are appended together,
                                    // so both lists keep the same order and length.
                                    expandedSummaryTableDefinitionData.PayItemIdLocationDataList.Add(locationData);
                                    expandedSummaryTableDefinitionData.PayItemIdsList.Add(value.ToString());
                                }
                            }
                        }
                    }
                }

                // Column definitions are parsed the same way as in the other two methods.
                foreach (var col in summaryBox.columns.Elements())
                {
                    var data = new SummaryTableColumnData
                    {
                        Name = col.Attribute("name").Value,
                        Source = col.Attribute("source").Value
                    };

                    if (data.Source == "Adhoc")
                    {
                        data.Adhoc = col.Attribute("adhoc").Value;
                    }
                    expandedSummaryTableDefinitionData.SummaryTableColumnDataList.Add(data);
                }
            }

            // If the XML has no ComputationSummaryBox, the object is returned with its initial
            // values and empty lists.
            return expandedSummaryTableDefinitionData;
        }
    }
}
