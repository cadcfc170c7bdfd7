/*
 * Keeps the linked-file records in memory as rows of one DataTable, held in a DataSet and exposed
 * through a BindingSource for form binding. The constructor must run first, because it builds the
 * 31-column schema that every other method indexes by column name. The add, read, update and
 * delete methods find a record with a linear scan over the ID column and act on the first match.
 * They copy field by field between a DataRow and a LinkedFiles.LinkedFile object, so a new field
 * needs a column here and a line in each copy method.
 */
using System;
using System.Data;
using Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation;
using Bentley.MicroStation.Elements;
using Bentley.MicroStation.InteropServices;

namespace App
{
    /// <summary>
    /// Owns the table, the data set that contains it and the binding source over it; the
    /// constructor sets all three and every method below works on them.
    /// </summary>
    class ApplicationData
    {
        internal DataSet LDM = null;
        /// <summary>
        /// Rows are matched by the ID column, which is neither unique nor a primary key, so
        /// duplicate IDs are possible and each lookup stops at the first one.
        /// </summary>
        internal DataTable LinkedFiles = null;

        /// <summary>
        /// Points at the same table instance the methods below edit, so bound controls see rows as
        /// they are added, changed or removed.
        /// </summary>
        internal System.Windows.Forms.BindingSource LinkedFilesBinding = null;

        internal ApplicationData()
        {
            this.LDM = new DataSet("LDM");

            // Columns added with the three-argument overload allow DBNull and have no default, so
            // a new row leaves them null until they are assigned.
            this.LinkedFiles = new DataTable("LinkedFiles");
            // ID is Int64 because every lookup casts it with (long); a null ID in any row makes
            // those casts throw during the scan.
            this.AddNewDataColumn(LinkedFiles, "ID",                     "System.Int64");
            this.AddNewDataColumn(LinkedFiles, "SecondaryIDs",           "System.String");
            // TimeStamp and LayoutFileTimeStamp must be filled in every row, since GetLinkedFile
            // casts them straight to DateTime.
            this.AddNewDataColumn(LinkedFiles, "TimeStamp",              "System.DateTime");
            this.AddNewDataColumn(LinkedFiles, "LayoutFileTimeStamp",    "System.DateTime");
            this.AddNewDataColumn(LinkedFiles, "SourcePath",             "System.String");
            this.AddNewDataColumn(LinkedFiles, "AbsolutePath",           "System.String");
            this.AddNewDataColumn(LinkedFiles, "Description",            "System.String");
            this.AddNewDataColumn(LinkedFiles, "Type",                   "System.String");
            // The seven Boolean columns are non-nullable with "false" as default, so the (bool)
            // casts in GetLinkedFile find a value even in a row that never set them.
            this.AddNewDataColumn(LinkedFiles, "PlotScale",              "System.Boolean", false, false, false, false, "false");
            this.AddNewDataColumn(LinkedFiles, "Update",                 "System.Boolean", false, false, false, false, "false");
            this.AddNewDataColumn(LinkedFiles, "Locked",                 "System.Boolean", false, false, false, false, "false");
            this.AddNewDataColumn(LinkedFiles, "SettingsLevel",          "System.String");
            this.AddNewDataColumn(LinkedFiles, "SettingsGroupName",      "System.String");
            this.AddNewDataColumn(LinkedFiles, "WorksheetName",          "System.String");
            this.AddNewDataColumn(LinkedFiles, "TableTitleCell",         "System.Boolean", false, false, false, false, "false");
            this.AddNewDataColumn(LinkedFiles, "TablePrintArea",         "System.Boolean", false, false, false, false, "false");
            this.AddNewDataColumn(LinkedFiles, "TableHeaderRows",        "System.String");
            this.AddNewDataColumn(LinkedFiles, "TableWidth",             "System.String");
            this.AddNewDataColumn(LinkedFiles, "TableHeight",            "System.String");
            this.AddNewDataColumn(LinkedFiles, "TableArrayX",            "System.String");
            this.AddNewDataColumn(LinkedFiles, "TableArrayY",            "System.String");
            this.AddNewDataColumn(LinkedFiles, "TextMaxLines",           "System.String");
            this.AddNewDataColumn(LinkedFiles, "WordPageSpacing",        "System.String");
            this.AddNewDataColumn(LinkedFiles, "WordPageBoundary",       "System.Boolean", false, false, false, false, "false");
            this.AddNewDataColumn(LinkedFiles, "QtyReport",              "System.Boolean", false, false, false, false, "false");
            this.AddNewDataColumn(LinkedFiles, "QtyReportHeaderRows",    "System.String");
            this.AddNewDataColumn(LinkedFiles, "QtyReportArrayX",        "System.String");
            this.AddNewDataColumn(LinkedFiles, "QtyReportCellLibrary",   "System.String");
            this.AddNewDataColumn(LinkedFiles, "QtyReportCellName",      "System.String");
            this.AddNewDataColumn(LinkedFiles, "QtyReportCellOffsetX",   "System.String");
            this.AddNewDataColumn(LinkedFiles, "QtyReportCellOffsetY",   "System.String");
            this.LDM.Tables.Add(LinkedFiles);

            this.LinkedFilesBinding = new System.Windows.Forms.BindingSource();
            // The binding source is set up only after the schema is complete and the table has
            // joined LDM.
            this.LinkedFilesBinding.DataSource = LinkedFiles;
        }

        /// <summary>
        /// Removes the first row whose ID equals id; when none matches, nothing changes.
        /// Rows.Remove takes the row out at once rather than marking it deleted.
        /// </summary>
        internal void DeleteRow(long id)
        {
            foreach (DataRow row in this.LinkedFiles.Rows)
            {
                long foundID = (long)row["ID"];
                if (foundID == id)
                {
                    this.LinkedFiles.Rows.Remove(row);
                    // Stopping right after the removal keeps the foreach from moving on over a
                    // collection it has just changed, and any later row with the same ID stays in
                    // place.
                    break;
                }
            }
        }

        /// <summary>
        /// Appends a row built from linkedFile without checking for an existing row with the same
        /// ElementID, so adding one element twice leaves two rows and lookups see only the first.
        /// </summary>
        internal void AddLinkedFile(LinkedFiles.LinkedFile linkedFile)
        {
            // NewRow gives a detached row with the table's schema and column defaults; it joins
            // the table only at Rows.Add below.
            DataRow row = this.LinkedFiles.NewRow();

            row["ID"] = linkedFile.ElementID;
            row["SecondaryIDs"] = linkedFile.SecondaryElementIDs;
            row["TimeStamp"] = linkedFile.TimeStamp;
            row["LayoutFileTimeStamp"] = linkedFile.LayoutFileTimeStamp;
            row["SourcePath"] = linkedFile.SourcePath;
            // AbsolutePath is derived from SourcePath and linkedFile.AbsolutePath is not read, so
            // the stored value is what Application.GetAbsolutePath returns at insert time.
            row["AbsolutePath"] = Application.GetAbsolutePath(linkedFile.SourcePath);
            row["Description"] = linkedFile.Description;
            row["Type"] = linkedFile.Type;
            row["PlotScale"] = linkedFile.PlotScale;
            row["Update"] = linkedFile.Update;
            row["Locked"] = linkedFile.Locked;
            row["SettingsLevel"] = linkedFile.SettingsLevel;
            row["SettingsGroupName"] = linkedFile.SettingsGroupName;
            row["WorksheetName"] = linkedFile.WorksheetName;
            row["TableTitleCell"] = linkedFile.TableTitleCell;
            row["TablePrintArea"] = linkedFile.TablePrintArea;
            row["TableHeaderRows"] = linkedFile.TableHeaderRows;
            row["TableWidth"] = linkedFile.TableWidth;
            row["TableHeight"] = linkedFile.TableHeight;
            row["TableArrayX"] = linkedFile.TableArrayX;
            row["TableArrayY"] = linkedFile.TableArrayY;
            row["TextMaxLines"] = linkedFile.TextMaxLines;
            row["WordPageSpacing"] = linkedFile.WordPageSpacing;
            row["WordPageBoundary"] = linkedFile.WordPageBoundary;
            row["QtyReport"] = linkedFile.QtyReport;
            row["QtyReportHeaderRows"] = linkedFile.QtyReportHeaderRows;
            row["QtyReportArrayX"] = linkedFile.QtyReportArrayX;
            row["QtyReportCellLibrary"] = linkedFile.QtyReportCellLibrary;
            row["QtyReportCellName"] = linkedFile.QtyReportCellName;
            row["QtyReportCellOffsetX"] = linkedFile.QtyReportCellOffsetX;
            row["QtyReportCellOffsetY"] = linkedFile.QtyReportCellOffsetY;

            this.LinkedFiles.Rows.Add(row);
        }

        /// <summary>
        /// Builds a fresh LinkedFile from the first row with the given ID, or returns null when no
        /// row matches. The object is a copy, so edits to it reach the table only through
        /// UpdateRow.
        /// </summary>
        internal LinkedFiles.LinkedFile GetLinkedFile(long elementID)
        {
            LinkedFiles.LinkedFile linkedFile = null;

            foreach (DataRow row in this.LinkedFiles.Rows)
            {
                long rowElementID = (long)row["ID"];
                if (rowElementID == elementID)
                {
                    linkedFile = new LinkedFiles.LinkedFile();
                    linkedFile.ElementID = (long)row["ID"];
                    // ToString turns a DBNull in a string column into "", so string fields come
                    // back empty rather than null.
                    linkedFile.SecondaryElementIDs = row["SecondaryIDs"].ToString();
                    linkedFile.TimeStamp = (DateTime)row["TimeStamp"];
                    linkedFile.LayoutFileTimeStamp = (DateTime)row["LayoutFileTimeStamp"];
                    linkedFile.SourcePath = row["SourcePath"].ToString();
                    // AbsolutePath is recomputed from SourcePath rather than read from its column.
                    linkedFile.AbsolutePath = Application.GetAbsolutePath(linkedFile.SourcePath);
                    linkedFile.Description = row["Description"].ToString();
                    linkedFile.Type = row["Type"].ToString();
                    linkedFile.PlotScale = (bool)row["PlotScale"];
                    linkedFile.Update = (bool)row["Update"];
                    linkedFile.Locked = (bool)row["Locked"];
                    linkedFile.SettingsLevel = row["SettingsLevel"].ToString();
                    linkedFile.SettingsGroupName = row["SettingsGroupName"].ToString();
                    linkedFile.WorksheetName = row["WorksheetName"].ToString();
                    linkedFile.TableTitleCell = (bool)row["TableTitleCell"];
                    linkedFile.TablePrintArea = (bool)row["TablePrintArea"];
                    linkedFile.TableHeaderRows = row["TableHeaderRows"].ToString();
                    linkedFile.TableWidth = row["TableWidth"].ToString();
                    linkedFile.TableHeight = row["TableHeight"].ToString();
                    linkedFile.TableArrayX = row["TableArrayX"].ToString();
                    linkedFile.TableArrayY = row["TableArrayY"].ToString();
                    linkedFile.TextMaxLines = row["TextMaxLines"].ToString();
                    linkedFile.WordPageSpacing = row["WordPageSpacing"].ToString();
                    linkedFile.WordPageBoundary = (bool)row["WordPageBoundary"];
                    linkedFile.QtyReport = (bool)row["QtyReport"];
                    linkedFile.QtyReportHeaderRows = row["QtyReportHeaderRows"].ToString();
                    linkedFile.QtyReportArrayX = row["QtyReportArrayX"].ToString();
                    linkedFile.QtyReportCellLibrary = row["QtyReportCellLibrary"].ToString();
                    linkedFile.QtyReportCellName = row["QtyReportCellName"].ToString();
                    linkedFile.QtyReportCellOffsetX = row["QtyReportCellOffsetX"].ToString();
                    linkedFile.QtyReportCellOffsetY = row["QtyReportCellOffsetY"].ToString();
                    break;
                }
            }

            return linkedFile;
        }

        /// <summary>
        /// Overwrites the first row whose ID equals elementID with every field of linkedFile, ID
        /// included, so a record can move to a new element ID; with no match nothing happens.
        /// </summary>
        internal void UpdateRow(long elementID, LinkedFiles.LinkedFile linkedFile)
        {
            foreach (DataRow row in this.LinkedFiles.Rows)
            {
                long rowElementID = (long)row["ID"];
                if (rowElementID == elementID)
                {
                    row["ID"] = linkedFile.ElementID;
                    row["SecondaryIDs"] = linkedFile.SecondaryElementIDs;
                    row["TimeStamp"] = linkedFile.TimeStamp;
                    row["LayoutFileTimeStamp"] = linkedFile.LayoutFileTimeStamp;
                    row["SourcePath"] = linkedFile.SourcePath;
                    // Unlike AddLinkedFile, AbsolutePath is copied from the object as given.
                    // GetLinkedFile fills it in for objects read from the table.
                    row["AbsolutePath"] = linkedFile.AbsolutePath;
                    row["Description"] = linkedFile.Description;
                    row["Type"] = linkedFile.Type;
                    row["PlotScale"] = linkedFile.PlotScale;
                    row["Update"] = linkedFile.Update;
                    row["Locked"] = linkedFile.Locked;
                    row["SettingsLevel"] = linkedFile.SettingsLevel;
                    row["SettingsGroupName"] = linkedFile.SettingsGroupName;
                    row["WorksheetName"] = linkedFile.WorksheetName;
                    row["TableTitleCell"] = linkedFile.TableTitleCell;
                    row["TablePrintArea"] = linkedFile.TablePrintArea;
                    row["TableHeaderRows"] = linkedFile.TableHeaderRows;
                    row["TableWidth"] = linkedFile.TableWidth;
                    row["TableHeight"] = linkedFile.TableHeight;
                    row["TableArrayX"] = linkedFile.TableArrayX;
                    row["TableArrayY"] = linkedFile.TableArrayY;
                    row["TextMaxLines"] = linkedFile.TextMaxLines;
                    row["WordPageSpacing"] = linkedFile.WordPageSpacing;
                    row["WordPageBoundary"] = linkedFile.WordPageBoundary;
                    row["QtyReport"] = linkedFile.QtyReport;
                    row["QtyReportHeaderRows"] = linkedFile.QtyReportHeaderRows;
                    row["QtyReportArrayX"] = linkedFile.QtyReportArrayX;
                    row["QtyReportCellLibrary"] = linkedFile.QtyReportCellLibrary;
                    row["QtyReportCellName"] = linkedFile.QtyReportCellName;
                    row["QtyReportCellOffsetX"] = linkedFile.QtyReportCellOffsetX;
                    row["QtyReportCellOffsetY"] = linkedFile.QtyReportCellOffsetY;

                    // AcceptChanges commits pending changes for the whole table, not just this
                    // row, so afterwards every row's RowState is Unchanged.
                    this.LinkedFiles.AcceptChanges();

                    break;
                }
            }
        }

        /// <summary>
        /// Plain column that is nullable, not unique, not auto-increment and has no default value;
        /// the type comes from Type.GetType on a full name such as "System.Int64".
        /// </summary>
        private void AddNewDataColumn(DataTable dt, string name, string datatype)
        {
            DataColumn dc = new DataColumn();
            dc.DataType = System.Type.GetType(datatype);
            dc.ColumnName = name;
            dc.AutoIncrement = false;
            dc.ReadOnly = false;
            dc.Unique = false;
            dt.Columns.Add(dc);
        }

        /// <summary>
        /// Like the three-argument form, but the caller sets auto-increment, read-only and unique;
        /// AllowDBNull and DefaultValue keep their DataColumn defaults.
        /// </summary>
        private void AddNewDataColumn(DataTable dt, string name, string datatype, bool  auto_increment, bool read_only, bool unique)
        {
            DataColumn dc = new DataColumn();
            dc.DataType = System.Type.GetType(datatype);
            dc.ColumnName = name;
            dc.AutoIncrement = auto_increment;
            dc.ReadOnly = read_only;
            dc.Unique = unique;
            dt.Columns.Add(dc);
        }

        /// <summary>
        /// Full form, used for the Boolean columns, that also sets AllowDBNull and DefaultValue;
        /// DataColumn converts the default to the column's type, so the string "false" becomes the
        /// Boolean false.
        /// </summary>
        private void AddNewDataColumn(DataTable dt, string name, string datatype, bool auto_increment, bool read_only, bool unique, bool allow_null, object default_value)
        {
            DataColumn dc = new DataColumn();
            dc.DataType = Type.GetType(datatype);
            dc.ColumnName = name;
            dc.AutoIncrement = auto_increment;
            dc.ReadOnly = read_only;
            dc.Unique = unique;
            dc.AllowDBNull = allow_null;
            dc.DefaultValue = default_value;
            dt.Columns.Add(dc);
        }
    }
}
