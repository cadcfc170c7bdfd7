/*
 * Defines the schema of App.NavigatorDataSet: three tables for design files, models and sheets,
 * each keyed by an auto-numbered ID and linked by relations from parent IDs to the Dgn_ID and
 * Model_ID columns of the child tables. Expression columns on the sheet table then pull file and
 * model values through those relations, so the tables and relations have to exist before
 * BuildSheetTableExpressions runs. GetSheetRowFieldString flattens a sheet row's descriptive
 * fields into one string. Each Build method adds to the DataSet, so calling one twice throws on
 * the duplicate table, relation or column name.
 */
using System;
using System.Data;

namespace BRIVABEX.SheetInfo.Methods._Navigator
{
    class BuildDataSet
    {
        internal Application App;

        internal BuildDataSet(Application app)
        {
            App = app;
        }

        internal void BuildDgnTable()
        {
            // FileExists defaults to true and FileModified to false for new rows, and neither
            // accepts DBNull.
            DataTable d = new DataTable("DgnMetadata");
            AddNewPrimaryKeyDataColumn(d, "ID");
            AddNewDataColumn(d, "Filename", "System.String");
            AddNewDataColumn(d, "FileFormat", "System.String");
            AddNewDataColumn(d, "FileExists", "System.Boolean", false, false, false, false, "true");
            AddNewDataColumn(d, "FileStamp", "System.String");
            AddNewDataColumn(d, "FileModified", "System.Boolean", false, false, false, false, "false");

            App.NavigatorDataSet.Tables.Add(d);
        }

        internal void BuildModelTable()
        {
            // Dgn_ID is matched to DgnMetadata.ID by the DgnModel relation; SheetXPoints and
            // SheetYPoints are read by the sheet table's expression columns.
            DataTable m = new DataTable("ModelMetadata");
            AddNewPrimaryKeyDataColumn(m, "ID");
            AddNewDataColumn(m, "Dgn_ID", "System.Int32");
            AddNewDataColumn(m, "ModelName", "System.String");
            AddNewDataColumn(m, "GlobalOrigin", "System.String");
            AddNewDataColumn(m, "WorkingUnits", "System.String");
            AddNewDataColumn(m, "SheetNumberReferences", "System.String");
            AddNewDataColumn(m, "SheetXPoints", "System.String");
            AddNewDataColumn(m, "SheetYPoints", "System.String");

            App.NavigatorDataSet.Tables.Add(m);
        }

        internal void BuildSheetTable()
        {
            // Apart from ID, these columns have no defaults and accept DBNull, which
            // GetFieldValueString turns into an empty string.
            DataTable m = new DataTable("SheetMetadata");
            AddNewPrimaryKeyDataColumn(m, "ID");
            AddNewDataColumn(m, "Dgn_ID", "System.Int32");
            AddNewDataColumn(m, "Model_ID", "System.Int32");
            AddNewDataColumn(m, "SheetNumber", "System.String");
            AddNewDataColumn(m, "ModelName", "System.String");
            AddNewDataColumn(m, "SheetNumberDisplay", "System.String");
            AddNewDataColumn(m, "SheetRevision", "System.String");
            AddNewDataColumn(m, "SheetDescription1", "System.String");
            AddNewDataColumn(m, "SheetDescription2", "System.String");
            AddNewDataColumn(m, "OriginalSheetNumber", "System.String");
            AddNewDataColumn(m, "ProjectDescription1", "System.String");
            AddNewDataColumn(m, "ProjectDescription2", "System.String");
            AddNewDataColumn(m, "County1", "System.String");
            AddNewDataColumn(m, "County2", "System.String");
            AddNewDataColumn(m, "FPI1", "System.String");
            AddNewDataColumn(m, "FPI2", "System.String");
            AddNewDataColumn(m, "StateRoadNumber", "System.String");
            AddNewDataColumn(m, "SheetComponent", "System.String");
            AddNewDataColumn(m, "SheetComponentSequence", "System.String");
            // SheetComponentOverride, Plot, Obsolete, Selected, SelectedForRevision and Mark have
            // no default, so an unset flag is DBNull rather than false.
            AddNewDataColumn(m, "SheetComponentOverride", "System.Boolean");
            AddNewDataColumn(m, "SheetType", "System.String");
            AddNewDataColumn(m, "Plot", "System.Boolean");
            AddNewDataColumn(m, "Obsolete", "System.Boolean");
            AddNewDataColumn(m, "PrintStyle", "System.String");
            AddNewDataColumn(m, "DigitalSignature", "System.String");
            AddNewDataColumn(m, "EngineeringRecord", "System.String");
            AddNewDataColumn(m, "Selected", "System.Boolean");
            AddNewDataColumn(m, "SelectedForRevision", "System.Boolean");
            AddNewDataColumn(m, "Mark", "System.Boolean");
            AddNewDataColumn(m, "PlotPoint1X", "System.String");
            AddNewDataColumn(m, "PlotPoint1Y", "System.String");
            AddNewDataColumn(m, "PlotPoint1Z", "System.String");
            AddNewDataColumn(m, "PlotPoint2X", "System.String");
            AddNewDataColumn(m, "PlotPoint2Y", "System.String");
            AddNewDataColumn(m, "PlotPoint2Z", "System.String");
            AddNewDataColumn(m, "PlotPoint3X", "System.String");
            AddNewDataColumn(m, "PlotPoint3Y", "System.String");
            AddNewDataColumn(m, "PlotPoint3Z", "System.String");
            AddNewDataColumn(m, "PlotPoint4X", "System.String");
            AddNewDataColumn(m, "PlotPoint4Y", "System.String");
            AddNewDataColumn(m, "PlotPoint4Z", "System.String");
            AddNewDataColumn(m, "StatePlanePoint1X", "System.String");
            AddNewDataColumn(m, "StatePlanePoint1Y", "System.String");
            AddNewDataColumn(m, "StatePlanePoint1Z", "System.String");
            AddNewDataColumn(m, "StatePlanePoint2X", "System.String");
            AddNewDataColumn(m, "StatePlanePoint2Y", "System.String");
            AddNewDataColumn(m, "StatePlanePoint2Z", "System.String");
            AddNewDataColumn(m, "StatePlanePoint3X", "System.String");
            AddNewDataColumn(m, "StatePlanePoint3Y", "System.String");
            AddNewDataColumn(m, "StatePlanePoint3Z", "System.String");
            AddNewDataColumn(m, "StatePlanePoint4X", "System.String");
            AddNewDataColumn(m, "StatePlanePoint4Y", "System.String");
            AddNewDataColumn(m, "StatePlanePoint4Z", "System.String");
            AddNewDataColumn(m, "SheetRevisionDate", "System.String");
            AddNewDataColumn(m, "SheetRevisionBy", "System.String");
            AddNewDataColumn(m, "SheetRevisionDescription", "System.String");
            // SheetPosition is Int32, while DgnPosition, SheetSetPosition and SheetPrintOrder are
            // strings, so sorting on those compares text, e.g. "10" comes before "9".
            AddNewDataColumn(m, "SheetPosition", "System.Int32");
            AddNewDataColumn(m, "DgnPosition", "System.String");
            AddNewDataColumn(m, "SheetSetPosition", "System.String");
            AddNewDataColumn(m, "SheetPrintOrder", "System.String");
            AddNewDataColumn(m, "SheetSetComponentID", "System.Int32");
            AddNewDataColumn(m, "OriginalFieldString", "System.String");

            App.NavigatorDataSet.Tables.Add(m);
        }

        internal string GetSheetRowFieldString(DataRow sheet_row)
        {
            // Concatenates 22 fields in a fixed order with no separator. For example, SheetNumber
            // "A1", SheetRevision "2", Plot true and everything else empty or DBNull gives
            // "A12True".
            string fieldstring = "";

            fieldstring += GetFieldValueString(sheet_row["SheetNumber"]);
            fieldstring += GetFieldValueString(sheet_row["SheetRevision"]);
            fieldstring += GetFieldValueString(sheet_row["SheetDescription1"]);
            fieldstring += GetFieldValueString(sheet_row["SheetDescription2"]);
            fieldstring += GetFieldValueString(sheet_row["ProjectDescription1"]);
            fieldstring += GetFieldValueString(sheet_row["ProjectDescription2"]);
            fieldstring += GetFieldValueString(sheet_row["County1"]);
            fieldstring += GetFieldValueString(sheet_row["County2"]);
            fieldstring += GetFieldValueString(sheet_row["FPI1"]);
            fieldstring += GetFieldValueString(sheet_row["FPI2"]);
            fieldstring += GetFieldValueString(sheet_row["StateRoadNumber"]);
            fieldstring += GetFieldValueString(sheet_row["SheetComponent"]);
            fieldstring += GetFieldValueString(sheet_row["SheetType"]);
            fieldstring += GetFieldValueString(sheet_row["Plot"]);
            fieldstring += GetFieldValueString(sheet_row["SheetComponentOverride"]);
            fieldstring += GetFieldValueString(sheet_row["Obsolete"]);
            fieldstring += GetFieldValueString(sheet_row["PrintStyle"]);
            fieldstring += GetFieldValueString(sheet_row["DigitalSignature"]);
            fieldstring += GetFieldValueString(sheet_row["EngineeringRecord"]);
            fieldstring += GetFieldValueString(sheet_row["SheetRevisionDate"]);
            fieldstring += GetFieldValueString(sheet_row["SheetRevisionBy"]);
            fieldstring += GetFieldValueString(sheet_row["SheetRevisionDescription"]);

            return fieldstring;
        }

        internal string GetFieldValueString(Object field)
        {
            String fieldstring = "";

            try
            {
                // A null field throws here and the catch returns an empty string. DBNull and any
                // type other than String, Boolean or Int32 also fall through to the empty string;
                // Booleans give "True" or "False".
                Type t = field.GetType();

                if (t == Type.GetType("System.String"))
                {
                    fieldstring = (String)field;
                }
                else if (t == Type.GetType("System.Boolean"))
                {
                    fieldstring = ((Boolean)field).ToString();
                }
                else if (t == Type.GetType("System.Int32"))
                {
                    fieldstring = ((Int32)field).ToString();
                }
            }
            catch
            {
            }

            return fieldstring;
        }

        internal void BuildSheetTableExpressions()
        {
            // The indexer returns null if BuildSheetTable has not run, and the first Add below
            // then throws.
            DataTable m = App.NavigatorDataSet.Tables["SheetMetadata"];

            // parent lookup columns

            AddNewDataColumn(m, "SheetDescription", "System.String", @"SheetDescription1 + ' ' + SheetDescription2");
            // Each Parent(DgnSheet) column shows the value from the DgnMetadata row whose ID
            // equals this row's Dgn_ID, and follows changes to that row.
            AddNewDataColumn(m, "Filename", "System.String", @"Parent(DgnSheet).Filename");
            AddNewDataColumn(m, "FileFormat", "System.String", @"Parent(DgnSheet).FileFormat");
            AddNewDataColumn(m, "FileExists", "System.Boolean", @"Parent(DgnSheet).FileExists");

            // Model points come through the ModelSheet relation on Model_ID, not through the
            // design file.
            AddNewDataColumn(m, "SheetXPoints", "System.String", @"Parent(ModelSheet).SheetXPoints");
            AddNewDataColumn(m, "SheetYPoints", "System.String", @"Parent(ModelSheet).SheetYPoints");
        }

        internal void BuildDgnSheetRelation()
        {
            DataColumn parentColumn = App.NavigatorDataSet.Tables["DgnMetadata"].Columns["ID"];
            DataColumn childColumn = App.NavigatorDataSet.Tables["SheetMetadata"].Columns["Dgn_ID"];

            // By default the relation also adds a foreign key constraint with cascading rules. A
            // sheet's Dgn_ID must then match an existing file ID or be DBNull, and deleting a file
            // row deletes its sheet rows.
            DataRelation relation = new DataRelation("DgnSheet", parentColumn, childColumn);

            App.NavigatorDataSet.Relations.Add(relation);
        }

        internal void BuildDgnModelRelation()
        {
            DataColumn parentColumn = App.NavigatorDataSet.Tables["DgnMetadata"].Columns["ID"];
            DataColumn childColumn = App.NavigatorDataSet.Tables["ModelMetadata"].Columns["Dgn_ID"];

            // The same constraint rules apply: a model row's Dgn_ID must name an existing file
            // row.
            DataRelation relation = new DataRelation("DgnModel", parentColumn, childColumn);

            App.NavigatorDataSet.Relations.Add(relation);
        }

        internal void BuildModelSheetRelation()
        {
            DataColumn parentColumn = App.NavigatorDataSet.Tables["ModelMetadata"].Columns["ID"];
            DataColumn childColumn = App.NavigatorDataSet.Tables["SheetMetadata"].Columns["Model_ID"];

            // With this relation a sheet row has two parents, its file through Dgn_ID and its
            // model through Model_ID.
            DataRelation relation = new DataRelation("ModelSheet", parentColumn, childColumn);

            App.NavigatorDataSet.Relations.Add(relation);
        }

        private void AddNewPrimaryKeyDataColumn(DataTable dt, string name)
        {
            // IDs start at 0 and step by 1, the default seed and step, so the third row added gets
            // 2. ReadOnly stops edits once the row is added, and setting PrimaryKey also forbids
            // DBNull.
            DataColumn id = new DataColumn();
            id.DataType = System.Type.GetType("System.Int32");
            id.ColumnName = name;
            id.AutoIncrement = true;
            id.ReadOnly = true;
            id.Unique = true;
            dt.Columns.Add(id);

            DataColumn[] PrimaryKeyColumn = new DataColumn[1];
            PrimaryKeyColumn[0] = id;
            dt.PrimaryKey = PrimaryKeyColumn;
        }
        
        private void AddNewDataColumn(DataTable dt, string name, string datatype)
        {
            DataColumn dc = new DataColumn();
            // datatype must be a full type name such as "System.Int32", because it is resolved
            // with Type.GetType.
            dc.DataType = System.Type.GetType(datatype);
            dc.ColumnName = name;
            dc.AutoIncrement = false;
            dc.ReadOnly = false;
            dc.Unique = false;
            dt.Columns.Add(dc);
        }

        private void AddNewDataColumn(DataTable dt, string name, string datatype, string expression)
        {
            DataColumn dc = new DataColumn();
            dc.DataType = System.Type.GetType("System.String");
            dc.ColumnName = name;
            // Setting Expression makes the column computed, so its values cannot be assigned
            // directly.
            dc.Expression = expression;
            dc.AutoIncrement = false;
            dc.Unique = false;
            dt.Columns.Add(dc);
        }

        private void AddNewDataColumn(DataTable dt, string name, string datatype, bool auto_increment, bool read_only, bool unique)
        {
            DataColumn dc = new DataColumn();
            dc.DataType = System.Type.GetType(datatype);
            dc.ColumnName = name;
            dc.AutoIncrement = auto_increment;
            dc.ReadOnly = read_only;
            dc.Unique = unique;
            dt.Columns.Add(dc);
        }

        private void AddNewDataColumn(DataTable dt, string name, string datatype, bool auto_increment, bool read_only, bool unique, bool allow_null, object defaultvalue)
        {
            DataColumn dc = new DataColumn();
            dc.DataType = System.Type.GetType(datatype);
            dc.ColumnName = name;
            dc.AutoIncrement = auto_increment;
            dc.ReadOnly = read_only;
            dc.Unique = unique;
            // With allow_null false, a row added without this value takes DefaultValue rather than
            // DBNull.
            dc.AllowDBNull = allow_null;
            dc.DefaultValue = defaultvalue;
            dt.Columns.Add(dc);
        }
    }
}
