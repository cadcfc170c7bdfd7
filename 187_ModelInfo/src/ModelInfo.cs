/*
 * Holds per-model metadata and writes a list of such records to a one-sheet Excel workbook with
 * ClosedXML. WriteModelInfoReport fixes the sheet name and hands off to the generic ExportExcel,
 * which reports the outcome as a string rather than throwing.
 */
using ClosedXML.Excel;
using System;
using System.Collections.Generic;

namespace ModelInfo
{
    public class ModelInfo
    {
        public string Filepath { get; set; }
        public string Filename { get; set; }
        public string Modelname { get; set; }
        public string Modeltype { get; set; }
        public string CoordinateSystem { get; set; }

        public bool IsReadonly { get; set; }

        public static string WriteModelInfoReport(List<ModelInfo> modelInfos, string filename)
        {
            return ExportExcel(modelInfos, filename, "Coordinates");
        }

        public static string ExportExcel<T>(List<T> list, string excelFilePath, string sheetName)
        {
            try
            {
                using (XLWorkbook wb = new XLWorkbook())
                {
                    var ws = wb.AddWorksheet(sheetName);
                    // With false, rows are written as a plain range, not an Excel table object.
                    ws.FirstCell().InsertTable(list, false);
                    wb.SaveAs(excelFilePath);
                    return "success";
                }
            }
            catch (Exception ex)
            {
                // Callers must check for "success"; any other value is the error text, such as a
                // save failure.
                return ex.Message;
            }
        }
    }
}
