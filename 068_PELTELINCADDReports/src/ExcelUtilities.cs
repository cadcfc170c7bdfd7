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
                for (int page = 0; page < worksheetCount; page++)
                {
                    ExcelWorksheet worksheet = page == 0 ? template
                        : package.Workbook.Worksheets.Add(tabulationDefinition.WorksheetBaseName + (page + 1), template);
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
    }
}
