using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace GalviVio
{
    /// <summary>
    /// The takeoff's helpers (stations, pay-item ids, the drawing's alignments), which its palettes, loaders and the
    /// takeoff engine call as Utilities. The log file is PELTELIN.CADD.Common's; the alignment members and
    /// IsNumericPayItemId are those of 208's Utilities.
    /// </summary>
    public static class Utilities
    {
        internal static void WriteToLogFile(string logFilePath, string message, Exception ex = null) =>
            PELTELIN.CADD.Common.Utilities.WriteToLogFile(logFilePath, message, ex);

        /// <summary>
        /// "12+34.56" or "12+34.56'" (the palettes' station boxes carry the foot mark), or a plain number, as 1234.56;
        /// an empty or unreadable station throws FormatException.
        /// </summary>
        internal static double ConvertStationToDouble(string station)
        {
            return double.Parse(station.Trim().Replace("+", "").Replace("'", ""), NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        /// <summary>1234.567 as "12+34.57".</summary>
        internal static string ConvertDoubleToStationFormat(double station)
        {
            double r = Math.Round(station, 2);
            string sign = r < 0 ? "-" : "";
            r = Math.Abs(r);
            double hundreds = Math.Floor(r / 100);
            return sign + hundreds.ToString(CultureInfo.InvariantCulture) + "+" + (r - hundreds * 100).ToString("00.00", CultureInfo.InvariantCulture);
        }

        /// <summary>The station as the reports print it: the station format.</summary>
        internal static string ConvertStationToReportFormat(double station) => ConvertDoubleToStationFormat(station);

        /// <summary>The offset to two places: -12.345 as "-12.35".</summary>
        internal static string ConvertDoubleToOffsetFormat(double offset) =>
            Math.Round(offset, 2).ToString("0.00", CultureInfo.InvariantCulture);

        /// <summary>
        /// Returns every alignment in the active drawing, sorted by name. Objects are opened inside
        /// a transaction that is disposed before returning, so the caller gets them after their
        /// transaction has ended.
        /// </summary>
        public static List<Alignment> GetAlignments()
        {
            List<Alignment> alignments = new List<Alignment>();

            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            ObjectIdCollection alignmentIds =
                CivilApplication.ActiveDocument.GetAlignmentIds();

            using(Transaction tx = db.TransactionManager.StartTransaction())
            {
                foreach(ObjectId alignmentId in alignmentIds)
                {
                    Alignment alignment =
                        (Alignment)tx.GetObject(alignmentId, OpenMode.ForRead);
                    alignments.Add(alignment);
                }
                tx.Commit();
            }

            alignments = alignments.OrderBy(x => x.Name).ToList();
            return alignments;
        }

        /// <summary>
        /// The palettes' alignment list: "&lt;None&gt;" first (index 0, no alignment), then the drawing's alignments by
        /// name with their station ranges.
        /// </summary>
        internal static List<AlignmentData> GetComboBoxAlignmentData()
        {
            List<AlignmentData> alignmentDataList = new List<AlignmentData> { new AlignmentData { Name = "<None>" } };
            foreach(Alignment alignment in GetAlignments())
            {
                alignmentDataList.Add(new AlignmentData
                {
                    ObjectId = alignment.ObjectId,
                    Name = alignment.Name,
                    StartingStation = alignment.StartingStation,
                    EndingStation = alignment.EndingStation
                });
            }
            return alignmentDataList;
        }

        /// <summary>
        /// Asks the user to pick an alignment in the active drawing; null when the pick is cancelled.
        /// </summary>
        internal static Alignment SelectAlignment()
        {
            var document = Application.DocumentManager.MdiActiveDocument;
            var options = new Autodesk.AutoCAD.EditorInput.PromptEntityOptions("\nSelect an Alignment: ");
            options.SetRejectMessage("\nInvalid selection, Please select an Alignment:");
            options.AddAllowedClass(typeof(Alignment), true);
            var result = document.Editor.GetEntity(options);
            if(result.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
            {
                return null;
            }
            using(Transaction tx = document.Database.TransactionManager.StartTransaction())
            {
                Alignment alignment = (Alignment)tx.GetObject(result.ObjectId, OpenMode.ForRead);
                tx.Commit();
                return alignment;
            }
        }

        /// <summary>
        /// Posts a message to the Civil event viewer of the active drawing, through the host's Civil COM application.
        /// </summary>
        internal static void WriteToAutoCADEventViewer(Autodesk.AECC.Interop.Land.AeccEventMessageType messageType, string message)
        {
            dynamic acadApplication = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication;
            var aeccApplication = (Autodesk.AECC.Interop.UiLand.AeccApplication)acadApplication.GetInterfaceObject("AeccXUiLand.AeccApplication.13.6");
            ((Autodesk.AECC.Interop.Land.AeccDatabase)aeccApplication.ActiveDocument.Database).AddEvent(messageType, "PELTELIN Takeoff Manager", message);
        }

        /// <summary>
        /// Writes a summary table as a comma-separated file: a line of the table's column names, then a line a summary
        /// row of the table's pay items (every row when the definition names none), each column valued as in the
        /// table's workbook.
        /// </summary>
        internal static void CreateCSVFile(List<SummaryTableData> summaryTablesData, PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableDefinitionData tableDefinition,
            string csvOutputFilePath)
        {
            List<string> payItemIds = tableDefinition.PayItemIdsList.Select(id => id.Trim()).ToList();
            var expanded = tableDefinition as PELTELIN.CADD.Reports.Core.Report_Data_Classes.ExpandedSummaryTableDefinitionData;
            var lines = new List<string>
            {
                string.Join(",", tableDefinition.SummaryTableColumnDataList.Select(c => CsvField(c.Name))
                    .Concat(expanded == null ? new string[0] : expanded.PayItemIdLocationDataList.Select(l => CsvField(l.PayItemId))))
            };
            foreach (SummaryTableData row in summaryTablesData.Where(r => payItemIds.Count == 0 || payItemIds.Contains(r.PayItemNumber.Trim())))
            {
                var fields = tableDefinition.SummaryTableColumnDataList.Select(c => CsvField(Convert.ToString(SummaryColumnValue(row, c), CultureInfo.InvariantCulture)));
                if (expanded != null)
                {
                    fields = fields.Concat(expanded.PayItemIdLocationDataList.Select(l =>
                        l.PayItemId.Trim() == row.PayItemNumber.Trim() ? row.QuantityP.ToString(CultureInfo.InvariantCulture) : ""));
                }
                lines.Add(string.Join(",", fields));
            }
            System.IO.File.WriteAllLines(csvOutputFilePath, lines);
        }

        // A column's value: the row's property named by its source (by its adhoc name for an "Adhoc" source), else by
        // the column's own name, as the table's workbook takes it.
        private static object SummaryColumnValue(SummaryTableData row, PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableColumnData column)
        {
            foreach (string name in new[] { column.Source == "Adhoc" ? column.Adhoc : column.Source, column.Name.Replace(" ", "") })
            {
                var property = typeof(SummaryTableData).GetProperty(name ?? "");
                if (property != null) return property.GetValue(row, null);
            }
            return null;
        }

        private static string CsvField(string value)
        {
            value = value ?? "";
            return value.IndexOfAny(new[] { ',', '"', '\n' }) >= 0 ? "\"" + value.Replace("\"", "\"\"") + "\"" : value;
        }

        /// <summary>
        /// Returns the first alignment whose name matches exactly, case included, or null when none
        /// matches or the drawing has no alignments.
        /// </summary>
        internal static Alignment GetAlignmentByName(string alignmentName)
        {
            Alignment alignment = null;

            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            ObjectIdCollection alignmentIds =
                CivilApplication.ActiveDocument.GetAlignmentIds();

            using(Transaction tx = db.TransactionManager.StartTransaction())
            {
                foreach(ObjectId alignmentId in alignmentIds)
                {
                    Alignment a = (Alignment)tx.GetObject(alignmentId, OpenMode.ForRead);
                    if(a.Name == alignmentName)
                    {
                        alignment = a;
                        break;
                    }
                }
                tx.Commit();
            }

            return alignment;
        }

        /// <summary>
        /// Spaces are removed before checking, so "123 45" counts as numeric. An empty or all-space
        /// id also returns true because no character fails the test; a null id throws.
        /// </summary>
        internal static bool IsNumericPayItemId(string payItemId)
        {
            bool isNumeric = true;

            string s = payItemId.Replace(" ", "");

            foreach(char c in s)
            {
                // Char.IsDigit accepts any Unicode decimal digit, not only 0 to 9.
                isNumeric = isNumeric && Char.IsDigit(c);
            }

            return isNumeric;
        }
    }
}
