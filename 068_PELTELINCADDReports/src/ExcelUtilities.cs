using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using OfficeOpenXml;

namespace PELTELIN.CADD.Reports
{
    /// <summary>
    /// Unit-of-measure rules for report quantities, handed on to the reports core library's copy,
    /// the reading of a worksheet into a list of records, and the writing of report workbooks from templates.
    /// </summary>
    public static class ExcelUtilities
    {
        public static int GetNumDecimalPlaces(string unitOfMeasure)
        {
            return PELTELIN.CADD.Reports.Core.Utilities.ExcelUtilities.GetNumDecimalPlaces(unitOfMeasure);
        }

        public static string GetUnitOfMeasureType(string unitOfMeasure)
        {
            return PELTELIN.CADD.Reports.Core.Utilities.ExcelUtilities.GetUnitOfMeasureType(unitOfMeasure);
        }

        /// <summary>
        /// Reads the named worksheet into one T a row: row 1 holds the column headers, each matched
        /// to the public property of T of the same name (case and spaces ignored); every later row
        /// with a value under a matched header becomes a record. Empty cells leave the property's
        /// default.
        /// </summary>
        public static List<T> ImportExcel<T>(string filename, string sheetName) where T : new()
        {
            List<T> records = new List<T>();
            using (ExcelPackage package = new ExcelPackage(new FileInfo(filename)))
            {
                ExcelWorksheet worksheet = package.Workbook.Worksheets[sheetName];
                if (worksheet == null)
                {
                    throw new ArgumentException("The workbook " + filename + " has no worksheet " + sheetName);
                }
                if (worksheet.Dimension == null)
                {
                    return records;
                }

                Dictionary<int, PropertyInfo> columns = new Dictionary<int, PropertyInfo>();
                for (int column = 1; column <= worksheet.Dimension.End.Column; column++)
                {
                    string header = (worksheet.Cells[1, column].Text ?? "").Replace(" ", "");
                    if (header == "")
                    {
                        continue;
                    }
                    foreach (PropertyInfo property in typeof(T).GetProperties(BindingFlags.Public | BindingFlags.Instance))
                    {
                        if (property.CanWrite && string.Equals(property.Name, header, StringComparison.OrdinalIgnoreCase))
                        {
                            columns[column] = property;
                            break;
                        }
                    }
                }

                for (int row = 2; row <= worksheet.Dimension.End.Row; row++)
                {
                    T record = new T();
                    bool filled = false;
                    foreach (KeyValuePair<int, PropertyInfo> column in columns)
                    {
                        ExcelRange cell = worksheet.Cells[row, column.Key];
                        if (cell.Value == null || cell.Text == "")
                        {
                            continue;
                        }
                        Type type = Nullable.GetUnderlyingType(column.Value.PropertyType) ?? column.Value.PropertyType;
                        object value = type == typeof(string) ? cell.Text : Convert.ChangeType(cell.Value, type);
                        column.Value.SetValue(record, value, null);
                        filled = true;
                    }
                    if (filled)
                    {
                        records.Add(record);
                    }
                }
            }
            return records;
        }

        /// <summary>
        /// Writes the records into the named worksheet of a new workbook (an existing file is replaced), as ImportExcel
        /// reads them back: row 1 holds the public property names of T, one row a record below it. True when the file
        /// was written.
        /// </summary>
        public static bool ExportExcel<T>(List<T> records, string filename, string sheetName)
        {
            if (File.Exists(filename))
            {
                File.Delete(filename);
            }
            PropertyInfo[] properties = typeof(T).GetProperties(BindingFlags.Public | BindingFlags.Instance).Where(p => p.CanRead).ToArray();
            using (ExcelPackage package = new ExcelPackage(new FileInfo(filename)))
            {
                ExcelWorksheet worksheet = package.Workbook.Worksheets.Add(sheetName);
                for (int column = 0; column < properties.Length; column++)
                {
                    worksheet.Cells[1, column + 1].Value = properties[column].Name;
                }
                for (int row = 0; row < records.Count; row++)
                {
                    for (int column = 0; column < properties.Length; column++)
                    {
                        worksheet.Cells[row + 2, column + 1].Value = properties[column].GetValue(records[row], null);
                    }
                }
                package.Save();
            }
            return File.Exists(filename);
        }

        /// <summary>
        /// Writes the tabulation of quantities by sheet into a copy of the template: one row a pay item from the
        /// definition's start row (the definition's columns, by column letter, take the row's fields of the same
        /// name), the sheets across the tabulation columns from their start column with the sheet number in the
        /// header row and the pay item's quantity on that sheet (blank when none). Each worksheet holds the
        /// tabulation's count of sheets; further worksheets are copies of the first, named base name and number.
        /// </summary>
        public static void CreateExcelFileFromTemplate(List<PELTELIN.CADD.Reports.Core.Report_Data_Classes.ViewFramePayItemData> viewFramePayItemDataList,
            PELTELIN.CADD.Reports.Core.Report_Data_Classes.TabulationOfQuantitiesDefinitionData tabulationDefinition,
            string excelTemplateFilePath, string excelOutputFilePath)
        {
            File.Copy(excelTemplateFilePath, excelOutputFilePath, true);

            int startRow = int.Parse(tabulationDefinition.WorksheetStartRow);
            int headerRow = int.Parse(tabulationDefinition.TabulationColumns.HeaderRow);
            int sheetsPerWorksheet = int.Parse(tabulationDefinition.TabulationColumns.Count);
            int firstSheetColumn = new ExcelAddress(tabulationDefinition.TabulationColumns.Start + "1").Start.Column;

            List<string> sheetNumbers = viewFramePayItemDataList.Select(d => d.SheetNumber).Distinct().ToList();
            var payItems = viewFramePayItemDataList.GroupBy(d => d.PayItemId).OrderBy(g => g.Key).ToList();

            using (ExcelPackage package = new ExcelPackage(new FileInfo(excelOutputFilePath)))
            {
                ExcelWorksheet template = package.Workbook.Worksheets[1];
                int worksheetCount = Math.Max(1, (sheetNumbers.Count + sheetsPerWorksheet - 1) / sheetsPerWorksheet);
                // The copies are made from the template before anything is written into it.
                List<ExcelWorksheet> worksheets = new List<ExcelWorksheet> { template };
                for (int page = 1; page < worksheetCount; page++)
                {
                    worksheets.Add(package.Workbook.Worksheets.Add(tabulationDefinition.WorksheetBaseName + (page + 1), template));
                }
                for (int page = 0; page < worksheetCount; page++)
                {
                    ExcelWorksheet worksheet = worksheets[page];
                    List<string> pageSheets = sheetNumbers.Skip(page * sheetsPerWorksheet).Take(sheetsPerWorksheet).ToList();
                    for (int i = 0; i < pageSheets.Count; i++)
                    {
                        worksheet.Cells[headerRow, firstSheetColumn + i].Value = pageSheets[i];
                    }

                    int row = startRow;
                    foreach (var payItem in payItems)
                    {
                        foreach (var column in tabulationDefinition.Columns)
                        {
                            FieldInfo field = typeof(PELTELIN.CADD.Reports.Core.Report_Data_Classes.ViewFramePayItemData).GetField(column.Source);
                            if (field != null)
                            {
                                worksheet.Cells[column.Name + row].Value = field.GetValue(payItem.First());
                            }
                        }
                        for (int i = 0; i < pageSheets.Count; i++)
                        {
                            double quantity = payItem.Where(d => d.SheetNumber == pageSheets[i]).Sum(d => d.Quantity);
                            if (quantity != 0)
                            {
                                worksheet.Cells[row, firstSheetColumn + i].Value = Math.Round(quantity, GetNumDecimalPlaces(payItem.First().UnitOfMeasure));
                            }
                        }
                        row++;
                    }
                }
                package.Save();
            }
        }

        /// <summary>Opens the workbook in the program the system gives its file type.</summary>
        public static void OpenExcelSpreadsheet(string excelFilePath)
        {
            Process.Start(excelFilePath);
        }

        /// <summary>
        /// Writes the summary rows of the table's pay items (every row when the definition names none) into a copy of
        /// the template: the definition's columns from column A, one row a summary row from the first worksheet's
        /// start row to its end row; further rows go on copies of that worksheet named by the worksheet naming (name
        /// and a suffix counting from its start suffix). A column takes the row's value named by its source (for an
        /// "Adhoc" source, by its adhoc name; else by the column's own name).
        /// </summary>
        public static void CreateExcelFileFromTemplate(List<PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableData> summaryTablesData,
            PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableDefinitionData tableDefinition,
            string excelTemplateFilePath, string excelOutputFilePath)
        {
            WriteSummaryTable(summaryTablesData, tableDefinition, null, excelTemplateFilePath, excelOutputFilePath);
        }

        /// <summary>
        /// As for a standard table; each row's quantity also goes into the column where the template holds its pay
        /// item id.
        /// </summary>
        public static void CreateExcelFileFromTemplate(List<PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableData> summaryTablesData,
            PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData tableDefinition,
            string excelTemplateFilePath, string excelOutputFilePath)
        {
            WriteSummaryTable(summaryTablesData, tableDefinition, tableDefinition.PayItemIdLocationDataList, excelTemplateFilePath, excelOutputFilePath);
        }

        /// <summary>
        /// As for an expanded table whose pay items each name their own column and function: a row's value in its pay
        /// item's column is the row's value named by that function (its quantity when the row has none of that name).
        /// </summary>
        public static void CreateExcelFileFromTemplate2(List<PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableData> summaryTablesData,
            PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData tableDefinition,
            string excelTemplateFilePath, string excelOutputFilePath)
        {
            WriteSummaryTable(summaryTablesData, tableDefinition, tableDefinition.PayItemIdLocationDataList, excelTemplateFilePath, excelOutputFilePath, true);
        }

        /// <summary>
        /// Deletes, on every worksheet, the pay item columns of an expanded table that hold no quantity below the
        /// pay item id row.
        /// </summary>
        public static void RemoveUnusedColumns(PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData tableDefinition, string excelFilePath)
        {
            using (ExcelPackage package = new ExcelPackage(new FileInfo(excelFilePath)))
            {
                foreach (ExcelWorksheet worksheet in package.Workbook.Worksheets)
                {
                    int lastRow = worksheet.Dimension == null ? 0 : worksheet.Dimension.End.Row;
                    var columns = tableDefinition.PayItemIdLocationDataList
                        .Select(l => new ExcelAddress(l.Column.Trim() + "1").Start.Column)
                        .Distinct().OrderByDescending(c => c).ToList();
                    foreach (int column in columns)
                    {
                        int idRow = int.Parse(tableDefinition.PayItemIdLocationDataList.First(l => new ExcelAddress(l.Column.Trim() + "1").Start.Column == column).Row);
                        bool used = false;
                        for (int row = idRow + 1; row <= lastRow && !used; row++)
                        {
                            used = worksheet.Cells[row, column].Value != null && worksheet.Cells[row, column].Text != "";
                        }
                        if (!used)
                        {
                            worksheet.DeleteColumn(column);
                        }
                    }
                }
                package.Save();
            }
        }

        /// <summary>The value of a summary row for a table column (see CreateExcelFileFromTemplate).</summary>
        internal static object SummaryColumnValue(PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableData row,
            PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableColumnData column)
        {
            foreach (string name in new[] { column.Source == "Adhoc" ? column.Adhoc : column.Source, column.Name.Replace(" ", "") })
            {
                PropertyInfo property = typeof(PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableData).GetProperty(name ?? "");
                if (property != null)
                {
                    return property.GetValue(row, null);
                }
            }
            return null;
        }

        private static void WriteSummaryTable(List<PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableData> summaryTablesData,
            PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableDefinitionData tableDefinition,
            List<PELTELIN.CADD.Reports.Core.Report_Data_Classes.PayItemIdLocationData> payItemLocations,
            string excelTemplateFilePath, string excelOutputFilePath, bool byFunction = false)
        {
            File.Copy(excelTemplateFilePath, excelOutputFilePath, true);

            List<string> payItemIds = tableDefinition.PayItemIdsList.Select(id => id.Trim()).ToList();
            var rows = summaryTablesData.Where(r => payItemIds.Count == 0 || payItemIds.Contains(r.PayItemNumber.Trim())).ToList();
            int startRow = int.Parse(tableDefinition.WorksheetStartRow1);
            int rowsPerWorksheet = int.Parse(tableDefinition.WorksheetEndRow1) - startRow + 1;

            using (ExcelPackage package = new ExcelPackage(new FileInfo(excelOutputFilePath)))
            {
                ExcelWorksheet first = package.Workbook.Worksheets[tableDefinition.WorksheetName1] ?? package.Workbook.Worksheets[1];
                int suffix = int.TryParse(tableDefinition.WorksheetNamingStartSuffix, out int start) ? start : 1;
                // The copies are made from the template's worksheet before anything is written into it.
                List<ExcelWorksheet> worksheets = new List<ExcelWorksheet> { first };
                for (int page = 1; page * rowsPerWorksheet < rows.Count; page++)
                {
                    worksheets.Add(package.Workbook.Worksheets.Add(tableDefinition.WorksheetNamingName + (++suffix), first));
                }
                ExcelWorksheet worksheet = first;
                for (int i = 0; i < rows.Count; i++)
                {
                    worksheet = worksheets[i / rowsPerWorksheet];
                    int row = startRow + i % rowsPerWorksheet;
                    for (int c = 0; c < tableDefinition.SummaryTableColumnDataList.Count; c++)
                    {
                        worksheet.Cells[row, c + 1].Value = SummaryColumnValue(rows[i], tableDefinition.SummaryTableColumnDataList[c]);
                    }
                    var location = payItemLocations?.FirstOrDefault(l => l.PayItemId.Trim() == rows[i].PayItemNumber.Trim());
                    if (location != null)
                    {
                        PropertyInfo function = byFunction && !string.IsNullOrEmpty(location.Function)
                            ? typeof(PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableData).GetProperty(location.Function) : null;
                        worksheet.Cells[location.Column.Trim() + row].Value = function != null ? function.GetValue(rows[i], null) : rows[i].QuantityP;
                    }
                }
                package.Save();
            }
        }
    }
}
