/*
 * Reads computation summary box definitions from XML and, for the expanded variants, looks up pay
 * item ids in the first worksheet of an Excel workbook through EPPlus. Each reader loads the XML,
 * projects every ComputationSummaryBox element lazily, and copies its attributes into a new
 * object. Scalar fields take the last box's values, while the pay item and column lists keep
 * growing across boxes. The expanded readers build each cell address by joining column text from
 * the XML with the shared row attribute, read that cell, and record the id both in PayItemIdsList
 * and together with its location. Column entries whose source is Adhoc also carry their adhoc
 * text.
 */
namespace PELTELIN.CADD.Reports.Xml.Data
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;
    using System.IO;


    using OfficeOpenXml;

    /// <summary>
    /// [DEPRECATED] Data class for reading a summary table definition XML file.
    /// </summary>
    [Obsolete("The Class is deprecated. Use by the old PELTELIN Takeoff Manager.")]
    public class SummaryTableDefinitionXmlData
    {
        /// <summary>
        /// Every setting is kept as the raw attribute or element text; row numbers and suffixes are
        /// not parsed or checked here.
        /// </summary>
        public string Description { get; set; } = "";
        public string SpreadsheetType { get; set; } = "";
        public string WorksheetName1 { get; set; } = "";
        public string WorksheetStartRow1 { get; set; } = "";
        public string WorksheetEndRow1 { get; set; } = "";
        public string WorksheetNamingName { get; set; } = "";
        public string WorksheetNamingStartSuffix { get; set; } = "";

        /// <summary>
        /// Holds the PayItems children's name attributes in the base reader, and the text of
        /// non-empty workbook cells in the expanded readers.
        /// </summary>
        public List<string> PayItemIdsList { get; set; } = new List<string>();

        public List<SummaryTableHeaderData> SummaryTableHeaderDataList { get; set; } = new List<SummaryTableHeaderData>();
        public List<SummaryTableColumnData> SummaryTableColumnDataList { get; set; } = new List<SummaryTableColumnData>();

        /// <summary>
        /// Read the Summary Table Definition XML file.
        /// </summary>
        /// <param name="templateDefinitionFile">The SummaryTableDefinition XML file.</param>
        /// <returns>A SummaryTableDefinitionData object.</returns>
        public static SummaryTableDefinitionXmlData GetSummaryTableDefinitionData(string templateDefinitionFile)
        {
            SummaryTableDefinitionXmlData summaryTableDefinitionData = new SummaryTableDefinitionXmlData();

            // Loads the whole file. A box missing any projected element or attribute throws
            // NullReferenceException once the foreach enumerates the lazy query.
            XDocument xmlDocument = XDocument.Load(templateDefinitionFile);
            var elements = from item in xmlDocument.Descendants("ComputationSummaryBox")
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
                               summaryTableHeader = item.Element("SummaryTableHeader"),
                               columns = item.Element("Columns")
                           };

            SummaryTableColumnData summaryTableColumnData;
          
            // With several ComputationSummaryBox elements, each one overwrites the scalar fields
            // so the last wins, but ids and columns from all boxes accumulate. With none, the
            // defaults stay and the lists are empty.
            foreach (var element in elements)
            {
                summaryTableDefinitionData.Description = element.description;
                summaryTableDefinitionData.SpreadsheetType = element.spreadsheetType;
                summaryTableDefinitionData.WorksheetName1 = element.name1;
                summaryTableDefinitionData.WorksheetStartRow1 = element.startRow1;
                summaryTableDefinitionData.WorksheetEndRow1 = element.endRow1;
                summaryTableDefinitionData.WorksheetNamingName = element.namingName;
                summaryTableDefinitionData.WorksheetNamingStartSuffix = element.namingStartSuffix;

                // Every child of PayItems counts, whatever its element name, and each one must
                // carry a name attribute.
                foreach (var item in element.payItems.Elements())
                {
                    summaryTableDefinitionData.PayItemIdsList.Add(item.Attribute("name").Value);
                }

                // Every child of Columns becomes a column entry in file order, and each needs both
                // name and source.
                foreach (var column in element.columns.Elements())
                {
                    summaryTableColumnData = new SummaryTableColumnData()
                    {
                        Name = column.Attribute("name").Value,
                        Source = column.Attribute("source").Value
                    };

                    // The source comparison is exact and case-sensitive. Only Adhoc columns need
                    // the adhoc attribute; the reader never looks for it on other columns.
                    if (summaryTableColumnData.Source == "Adhoc")
                    {
                        summaryTableColumnData.Adhoc = column.Attribute("adhoc").Value;
                    }

                    summaryTableDefinitionData.SummaryTableColumnDataList.Add(summaryTableColumnData);
                }
            }

            return summaryTableDefinitionData;
        }
    }

    /// <summary>
    /// [DEPRECATED] Data class for reading a expanded (two worksheet) summary table XML file.
    /// </summary>
    [Obsolete("The Class is deprecated. Use by the old PELTELIN Takeoff Manager.")]
    public class ExpandedSummaryTableDefinitionData : SummaryTableDefinitionXmlData
    {
        /// <summary>
        /// Settings for the second worksheet, kept as text like the inherited first-worksheet
        /// fields.
        /// </summary>
        public string WorksheetName2 { get; set; } = "";
        public string WorksheetStartRow2 { get; set; } = "";
        public string WorksheetEndRow2 { get; set; } = "";

        /// <summary>
        /// Pairs each pay item id read from the workbook with the column and row it came from, in
        /// the order the columns are listed.
        /// </summary>
        public List<PayItemIdLocationData> PayItemIdLocationDataList { get; set; } = new List<PayItemIdLocationData>();

        /// <summary>
        /// Reads the summary table definition xml file and the pay item ids from the first worksheet of the summary table excel file.
        /// </summary>
        /// <param name="summaryTableXmlFile"> The summary table definition xml file</param>
        /// <param name="summaryTableExcelFile"> The summary table excel file</param>
        /// <returns>A SummaryTableDefinitionData object.</returns>
        public static ExpandedSummaryTableDefinitionData GetExpandedSummaryTableDefinitionData(string summaryTableXmlFile, string summaryTableExcelFile)
        {
            ExpandedSummaryTableDefinitionData summaryTableDefinitionData = new ExpandedSummaryTableDefinitionData();

            XDocument xmlDocument = XDocument.Load(summaryTableXmlFile);
            // Here Worksheet2 and the PayItems columns and row attributes are also required; a
            // missing one throws when the loop enumerates the box.
            var elements =  from item in xmlDocument.Descendants("ComputationSummaryBox")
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
                                payItemIdColumns = item.Element("PayItems").Attribute("columns").Value,
                                payItemIdsRow =  item.Element("PayItems").Attribute("row").Value,
                                columns = item.Element("Columns")                                
                            };

            string payItemIdsRow;
            string[] payItemIdColumns;

            FileInfo excelFile;

            ExcelWorkbook excelWorkbook;
            ExcelWorksheet excelWorksheet;
            int columnIndex = 0;
            string address;
            object value;

            PayItemIdLocationData payItemIdLocationData;
            SummaryTableColumnData summaryTableColumnData;
            
            foreach (var element in elements)
            {
                summaryTableDefinitionData.Description = element.description;
                summaryTableDefinitionData.SpreadsheetType = element.spreadsheetType;
                summaryTableDefinitionData.WorksheetName1 = element.name1;
                summaryTableDefinitionData.WorksheetStartRow1 = element.startRow1;
                summaryTableDefinitionData.WorksheetEndRow1 = element.endRow1;
                summaryTableDefinitionData.WorksheetName2 = element.name2;
                summaryTableDefinitionData.WorksheetStartRow2 = element.startRow2;
                summaryTableDefinitionData.WorksheetEndRow2 = element.endRow2;
                summaryTableDefinitionData.WorksheetNamingName = element.namingName;
                summaryTableDefinitionData.WorksheetNamingStartSuffix = element.namingStartSuffix;

                payItemIdsRow = element.payItemIdsRow;
                // Split on commas without trimming, so columns C,D,E with row 5 give addresses C5,
                // D5 and E5. Any space after a comma stays part of the column text.
                payItemIdColumns = element.payItemIdColumns.Split(',');

                // The workbook is opened again for each box and disposed at the end of the using
                // block, so no package outlives the loop pass.
                excelFile = new FileInfo(summaryTableExcelFile);

                using (ExcelPackage excelPackage = new ExcelPackage(excelFile))
                {
                    excelWorkbook = excelPackage.Workbook;

                    if (excelWorkbook != null)
                    {
                        // A workbook without worksheets skips the pay item lookup and adds no ids,
                        // but the column entries below are still read.
                        if (excelWorkbook.Worksheets.Count > 0)
                        {
                            // Only the first worksheet is searched; WorksheetName1 plays no part
                            // in choosing it.
                            excelWorksheet = excelWorkbook.Worksheets.First();

                            // columnIndex is reset for each box and moves in step with the
                            // foreach, so the address and the recorded Column both use the same
                            // piece as the loop item.
                            columnIndex = 0;
                            foreach (var item in payItemIdColumns)
                            {
                                address = payItemIdColumns[columnIndex] + payItemIdsRow;

                                // An empty cell returns null. Any other value is stored through
                                // ToString, so a numeric cell becomes its text form.
                                value = excelWorksheet.Cells[address].Value;

                                if (value != null)
                                {
                                    payItemIdLocationData = new PayItemIdLocationData()
                                    {
                                        PayItemId = value.ToString(),
                                        Row = payItemIdsRow,
                                        Column = payItemIdColumns[columnIndex]
                                    };

                                    summaryTableDefinitionData.PayItemIdLocationDataList.Add(payItemIdLocationData);

                                    // The id goes into both lists together, so PayItemIdsList and
                                    // PayItemIdLocationDataList stay the same length and order in
                                    // this reader.
                                    summaryTableDefinitionData.PayItemIdsList.Add(value.ToString());
                                }
                                else
                                {
                                    // An empty cell is only reported on the console and skipped;
                                    // no entry is added for it.
                                    Console.WriteLine("Example data incorrectly formatted.");
                                }

                                columnIndex++;

                            }
                           
                        }
                    }
                }

                // Column entries are read after the workbook is closed, with the same Adhoc
                // handling as the base reader.
                foreach (var column in element.columns.Elements())
                {
                    summaryTableColumnData = new SummaryTableColumnData()
                    {
                        Name = column.Attribute("name").Value,
                        Source = column.Attribute("source").Value
                    };

                    if (summaryTableColumnData.Source == "Adhoc")
                    {
                        summaryTableColumnData.Adhoc = column.Attribute("adhoc").Value;
                    }

                    summaryTableDefinitionData.SummaryTableColumnDataList.Add(summaryTableColumnData);
                }

            }

            return summaryTableDefinitionData;
        }


        /// <summary>
        /// In this variant each PayItems child names its own column and adhoc text instead of a
        /// comma list, and the row still comes from the PayItems row attribute.
        /// </summary>
        public static ExpandedSummaryTableDefinitionData GetExpandedSummaryTableDefinitionData2(string summaryTableXmlFile, string summaryTableExcelFile)
        {
            ExpandedSummaryTableDefinitionData summaryTableDefinitionData = new ExpandedSummaryTableDefinitionData();

            XDocument xmlDocument = XDocument.Load(summaryTableXmlFile);
            var elements =  from item in xmlDocument.Descendants("ComputationSummaryBox")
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
                                payItemIdsRow =  item.Element("PayItems").Attribute("row").Value,
                                payItems = item.Element("PayItems"),
                                columns = item.Element("Columns")
                            };

            string payItemIdsRow = "";
            FileInfo excelFile;

            ExcelWorkbook excelWorkbook;
            ExcelWorksheet excelWorksheet;
            string payItemIdColumn;
            string payItemAdhoc;
            string address;
            object value;

            PayItemIdLocationData payItemIdLocationData;
            SummaryTableColumnData summaryTableColumnData;

            foreach (var element in elements)
            {
                summaryTableDefinitionData.Description = element.description;
                summaryTableDefinitionData.SpreadsheetType = element.spreadsheetType;
                summaryTableDefinitionData.WorksheetName1 = element.name1;
                summaryTableDefinitionData.WorksheetStartRow1 = element.startRow1;
                summaryTableDefinitionData.WorksheetEndRow1 = element.endRow1;
                summaryTableDefinitionData.WorksheetName2 = element.name2;
                summaryTableDefinitionData.WorksheetStartRow2 = element.startRow2;
                summaryTableDefinitionData.WorksheetEndRow2 = element.endRow2;
                summaryTableDefinitionData.WorksheetNamingName = element.namingName;
                summaryTableDefinitionData.WorksheetNamingStartSuffix = element.namingStartSuffix;

                payItemIdsRow = element.payItemIdsRow;

                excelFile = new FileInfo(summaryTableExcelFile);

                using (ExcelPackage excelPackage = new ExcelPackage(excelFile))
                {
                    excelWorkbook = excelPackage.Workbook;

                    if (excelWorkbook != null)
                    {
                        if (excelWorkbook.Worksheets.Count > 0)
                        {
                            excelWorksheet = excelWorkbook.Worksheets.First();

                            // Every child of PayItems is visited, whatever its element name, in
                            // document order.
                            foreach (var payItem in element.payItems.Elements())
                            {
                                // Both attributes are read before the cell, so every pay item
                                // child needs column and adhoc even when its cell turns out empty.
                                payItemIdColumn = payItem.Attribute("column").Value;
                                payItemAdhoc = payItem.Attribute("adhoc").Value;

                                // For column F and row 7 the address is F7.
                                address = payItemIdColumn + payItemIdsRow;

                                value = excelWorksheet.Cells[address].Value;

                                // Empty cells are skipped silently here, without the console
                                // message the other expanded reader writes.
                                if (value != null)
                                {
                                    // Replace removes every FUNCTION: occurrence from the adhoc
                                    // text, so FUNCTION:ABC gives ABC, and text without the prefix
                                    // passes through unchanged.
                                    payItemIdLocationData = new PayItemIdLocationData()
                                    {
                                        PayItemId = value.ToString(),
                                        Row = payItemIdsRow,
                                        Column = payItemIdColumn,
                                        Function = payItemAdhoc.Replace("FUNCTION:","")
                                    };

                                    summaryTableDefinitionData.PayItemIdLocationDataList.Add(payItemIdLocationData);

                                    summaryTableDefinitionData.PayItemIdsList.Add(value.ToString());
                                }
                            }
                           
                        }
                    }
                }

                // Columns are read the same way as in the other readers, after the workbook
                // package has been disposed.
                foreach (var column in element.columns.Elements())
                {
                    summaryTableColumnData = new SummaryTableColumnData()
                    {
                        Name = column.Attribute("name").Value,
                        Source = column.Attribute("source").Value
                    };

                    if (summaryTableColumnData.Source == "Adhoc")
                    {
                        summaryTableColumnData.Adhoc = column.Attribute("adhoc").Value;
                    }

                    summaryTableDefinitionData.SummaryTableColumnDataList.Add(summaryTableColumnData);
                }

            }
            return summaryTableDefinitionData;
        }             
    }
}
