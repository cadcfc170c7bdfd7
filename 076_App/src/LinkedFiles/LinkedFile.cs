/*
 * Holds, as public fields, what is recorded about one linked file: an element ID, two timestamps,
 * source and absolute paths, and options for tables, text, Word pages and quantity reports. Most
 * of these options are kept as strings with empty-string defaults, and the flags default to false.
 * Clone gives a copy that a caller can change without touching the original.
 */
using System;
using Bentley.Interop.MicroStationDGN;

namespace App.LinkedFiles {
    public class LinkedFile {
        public long ElementID = 0;
        /// <summary>
        /// This field has no initializer, so it stays at default(DateTime) until it is assigned,
        /// and Clone copies that default as well.
        /// </summary>
        public DateTime TimeStamp;
        public DateTime LayoutFileTimeStamp;
        public string AbsolutePath = "";
        public string SourcePath = "";
        public string Description = "";
        public string Type = "";
        public string SettingsLevel = "";
        public string SettingsGroupName = "";
        public string SecondaryElementIDs = ""; //comma delimited string
        public bool Update = false;
        public bool Locked = false;
        public bool PlotScale = false;
        public string WorksheetName = "";
        /// <summary>
        /// The table, text and quantity-report sizes and counts are stored as text, not numbers, so
        /// any code that uses them has to parse them first.
        /// </summary>
        public string TableHeaderRows = "";
        public string TableWidth = "";
        public string TableHeight = "";
        public string TableArrayX = "";
        public string TableArrayY = "";
        public string TextMaxLines = "";
        public bool TableTitleCell = false;
        public bool TablePrintArea = false;
        public string WordPageSpacing = "";
        public bool WordPageBoundary = false;
        public bool QtyReport = false;
        public bool QtyReportPlaceTitleBlock = false;
        public string QtyReportHeaderRows = "";
        public string QtyReportArrayX = "";
        public string QtyReportCellLibrary = "";
        public string QtyReportCellName = "";
        public string QtyReportCellOffsetX = "";
        public string QtyReportCellOffsetY = "";

        public LinkedFile() {
            
        }

        /// <summary>
        /// Copies every field one at a time. Each field is a value type or an immutable string, so
        /// the copy shares nothing mutable with the original. A field added to the class but not
        /// listed here comes back in the clone at its default value: 0, "", false or
        /// default(DateTime).
        /// </summary>
        public LinkedFile Clone() {
            LinkedFile lf = new LinkedFile();

            lf.ElementID = this.ElementID;
            lf.TimeStamp = this.TimeStamp;
            lf.LayoutFileTimeStamp = this.LayoutFileTimeStamp;
            lf.AbsolutePath = this.AbsolutePath;
            lf.SourcePath = this.SourcePath;
            lf.Description = this.Description;
            lf.Type = this.Type;
            lf.SettingsLevel = this.SettingsLevel;
            lf.SettingsGroupName = this.SettingsGroupName;
            lf.SecondaryElementIDs = this.SecondaryElementIDs;
            lf.Update = this.Update;
            lf.Locked = this.Locked;
            lf.PlotScale = this.PlotScale;
            lf.WorksheetName = this.WorksheetName;
            lf.TableHeaderRows = this.TableHeaderRows;
            lf.TableWidth = this.TableWidth;
            lf.TableHeight = this.TableHeight;
            lf.TableArrayX = this.TableArrayX;
            lf.TableArrayY = this.TableArrayY;
            lf.TextMaxLines = this.TextMaxLines;
            lf.TableTitleCell = this.TableTitleCell;
            lf.TablePrintArea = this.TablePrintArea;
            lf.WordPageSpacing = this.WordPageSpacing;
            lf.WordPageBoundary = this.WordPageBoundary;
            lf.QtyReport = this.QtyReport;
            lf.QtyReportPlaceTitleBlock = this.QtyReportPlaceTitleBlock;
            lf.QtyReportHeaderRows = this.QtyReportHeaderRows;
            lf.QtyReportArrayX = this.QtyReportArrayX;
            lf.QtyReportCellLibrary = this.QtyReportCellLibrary;
            lf.QtyReportCellName = this.QtyReportCellName;
            lf.QtyReportCellOffsetX = this.QtyReportCellOffsetX;
            lf.QtyReportCellOffsetY = this.QtyReportCellOffsetY;

            return lf;
        }

    }
}
