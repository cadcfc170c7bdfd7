using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using OfficeOpenXml;

namespace PELTELIN.CADD.Reports
{
    /// <summary>
    /// Unit-of-measure rules for report quantities, handed on to the reports core library's copy,
    /// and the reading of a worksheet into a list of records.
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
    }
}
