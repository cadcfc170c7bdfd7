/*
 * Builds the schema of the DataSet reached through App.XsDataSet. Each Build method creates one
 * named DataTable, adds its columns through the AddNewDataColumn overloads and adds the table to
 * the DataSet; each Define method links an existing parent ID column to a child column with a
 * DataRelation. The Build calls for the tables a relation names must come before its Define call,
 * because tables are looked up by name and a missing one yields null. Every method adds a fixed
 * name, so calling one twice on the same DataSet throws a duplicate-name exception. No rows are
 * added here.
 */
using System;
using System.Data;

namespace Peltelin.XS.Methods
{
    class XsDataSetMethods
    {
        /// <summary>
        /// The owning application object; only its XsDataSet property is used, and every method
        /// here writes into that DataSet.
        /// </summary>
        private Application App;

        /// <summary>
        /// Leaves App null, so any Build or Define call on an instance made this way throws a
        /// NullReferenceException; the internal constructor gives a working instance.
        /// </summary>
        public XsDataSetMethods() { }

        internal XsDataSetMethods(Application app)
        {
            App = app;
        }
      
        /// <summary>
        /// XSCells is the parent table of the SurfaceLines, EmbankmentDensityLogRuns and
        /// ReferenceElements relations, so it must be built before any of those three Define
        /// methods run.
        /// </summary>
        public void BuildXSCellsTable()
        {
            DataTable dt = new DataTable("XSCells");

            // Every ID column is auto-increment, read-only and unique. With the default seed 0 and
            // step 1, the first row added gets 0 and the next gets 1, and the value cannot be
            // changed once assigned. These are the values the child tables' link columns must
            // hold.
            AddNewDataColumn(dt, "ID", "System.Int32", true, true, true);
            AddNewDataColumn(dt, "RelativeFilepath", "System.String");
            AddNewDataColumn(dt, "ModelName", "System.String");
            AddNewDataColumn(dt, "Alignment", "System.String");
            AddNewDataColumn(dt, "Region", "System.Int32");
            // The eight-argument overload gives Station a default of 0.0, so new rows hold 0.0
            // rather than DBNull until set; columns added with the three-argument overload start
            // as DBNull.
            AddNewDataColumn(dt, "Station", "System.Double", false, false, false, true, 0.0);

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// SurfaceLines sits in the middle of the hierarchy: its XSCell_ID points at XSCells, and
        /// its own ID is the parent key for both LinePoints and DigitizerLineData.
        /// </summary>
        public void BuildSurfaceLinesTable()
        {
            DataTable dt = new DataTable("SurfaceLines");

            AddNewDataColumn(dt, "ID", "System.Int32", true, true, true);
            // A plain nullable Int32. Once DefineSurfaceLinesRelation has run, a non-null value
            // must match an existing XSCells ID, while DBNull passes the foreign-key check.
            AddNewDataColumn(dt, "XSCell_ID", "System.Int32");
            AddNewDataColumn(dt, "Surface", "System.String");
            AddNewDataColumn(dt, "Designation", "System.String");
            // Line_Length and the Min/Max coordinate columns have no default, so they stay DBNull
            // until assigned, and casting an unset one to double throws.
            AddNewDataColumn(dt, "Line_Length", "System.Double");
            AddNewDataColumn(dt, "Min_x", "System.Double");
            AddNewDataColumn(dt, "Min_y", "System.Double");
            AddNewDataColumn(dt, "Min_z", "System.Double");
            AddNewDataColumn(dt, "Max_x", "System.Double");
            AddNewDataColumn(dt, "Max_y", "System.Double");
            AddNewDataColumn(dt, "Max_z", "System.Double");

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// Rows attach to a SurfaceLines row through Line_ID. PointSeq is an ordinary Int32 with no
        /// uniqueness or auto-increment, so the order of a line's points rests only on the values
        /// stored.
        /// </summary>
        public void BuildLinePointsTable()
        {
            DataTable dt = new DataTable("LinePoints");

            AddNewDataColumn(dt, "ID", "System.Int32", true, true, true);
            AddNewDataColumn(dt, "Line_ID", "System.Int32");
            AddNewDataColumn(dt, "PointSeq", "System.Int32");
            AddNewDataColumn(dt, "Offset", "System.Double");
            AddNewDataColumn(dt, "Elevation", "System.Double");
            AddNewDataColumn(dt, "x", "System.Double");
            AddNewDataColumn(dt, "y", "System.Double");
            AddNewDataColumn(dt, "z", "System.Double");

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// Child of XSCells. Offset and elevation each get a text column, a numeric value and
        /// start/end x, y, z columns; none has a default, so unset values are DBNull.
        /// </summary>
        public void BuildReferenceElementsTable()
        {
            DataTable dt = new DataTable("ReferenceElements");

            AddNewDataColumn(dt, "ID", "System.Int32", true, true, true);
            AddNewDataColumn(dt, "XSCell_ID", "System.Int32");
            AddNewDataColumn(dt, "OffsetText", "System.String");
            AddNewDataColumn(dt, "OffsetValue", "System.Double");
            AddNewDataColumn(dt, "OffsetStart_x", "System.Double");
            AddNewDataColumn(dt, "OffsetStart_y", "System.Double");
            AddNewDataColumn(dt, "OffsetStart_z", "System.Double");
            AddNewDataColumn(dt, "OffsetEnd_x", "System.Double");
            AddNewDataColumn(dt, "OffsetEnd_y", "System.Double");
            AddNewDataColumn(dt, "OffsetEnd_z", "System.Double");
            AddNewDataColumn(dt, "ElevationText", "System.String");
            AddNewDataColumn(dt, "ElevationValue", "System.Double");
            AddNewDataColumn(dt, "ElevationStart_x", "System.Double");
            AddNewDataColumn(dt, "ElevationStart_y", "System.Double");
            AddNewDataColumn(dt, "ElevationStart_z", "System.Double");
            AddNewDataColumn(dt, "ElevationEnd_x", "System.Double");
            AddNewDataColumn(dt, "ElevationEnd_y", "System.Double");
            AddNewDataColumn(dt, "ElevationEnd_z", "System.Double");
            // Declared Int32, so this ratio can hold only whole numbers, unlike the Double value
            // columns around it.
            AddNewDataColumn(dt, "HorzToVert_Ratio", "System.Int32");

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// The only table with two parents: XSCell_ID links it to XSCells and EmbankmentSection_ID
        /// links it to EmbankmentTypicalSectionData, so both parent tables must exist before its
        /// relations are defined.
        /// </summary>
        public void BuildEmbankmentDensityLogRunsTable()
        {
            DataTable dt = new DataTable("EmbankmentDensityLogRuns");

            AddNewDataColumn(dt, "ID", "System.Int32", true, true, true);
            AddNewDataColumn(dt, "XSCell_ID", "System.Int32");
            AddNewDataColumn(dt, "EmbankmentSection_ID", "System.Int32");
            // All measurement and control-point columns default to 0.0, so a new row reads 0.0 for
            // any coordinate not yet written rather than DBNull.
            AddNewDataColumn(dt, "Proposed", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "Proposed_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "Proposed_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "Proposed_z", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "Existing", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "Existing_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "Existing_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "Existing_z", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "LtControlStart_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "LtControlStart_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "LtControlStart_z", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "LtControlEnd_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "LtControlEnd_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "LtControlEnd_z", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "RtControlStart_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "RtControlStart_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "RtControlStart_z", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "RtControlEnd_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "RtControlEnd_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "RtControlEnd_z", "System.Double", false, false, false, true, 0.0);

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// Second child of SurfaceLines via Line_ID; nothing here limits how many rows may share
        /// one Line_ID.
        /// </summary>
        public void BuildDigitizerLineDataTable()
        {
            DataTable dt = new DataTable("DigitizerLineData");

            AddNewDataColumn(dt, "ID", "System.Int32", true, true, true);
            AddNewDataColumn(dt, "Line_ID", "System.Int32");
            // The default is the boxed int 0, matching the Int32 column type. The helper assigns
            // DataType before DefaultValue, so the default is checked against that type.
            AddNewDataColumn(dt, "ElementCount", "System.Int32", false, false, false, true, 0);
            AddNewDataColumn(dt, "PointCount", "System.Int32", false, false, false, true, 0);

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// Parent table for EmbankmentDensityLogRuns.EmbankmentSection_ID. The stations default to
        /// 0.0, while the regions, limit fields, layer values and the four name/value pad pairs
        /// start as DBNull.
        /// </summary>
        public void BuildEmbankmentTypicalSectionDataTable()
        {
            DataTable dt = new DataTable("EmbankmentTypicalSectionData");

            AddNewDataColumn(dt, "ID", "System.Int32", true, true, true);
            AddNewDataColumn(dt, "FinNo", "System.String");
            AddNewDataColumn(dt, "Location", "System.String");
            AddNewDataColumn(dt, "Alignment", "System.String");
            AddNewDataColumn(dt, "BeginStation", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "BeginRegion", "System.Int32");
            AddNewDataColumn(dt, "EndStation", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "EndRegion", "System.Int32");
            AddNewDataColumn(dt, "LimitType", "System.String");
            AddNewDataColumn(dt, "LimitDisplay", "System.String");
            AddNewDataColumn(dt, "Surface", "System.Double");
            AddNewDataColumn(dt, "Base", "System.Double");
            AddNewDataColumn(dt, "Subgrade", "System.Double");
            AddNewDataColumn(dt, "Undercut", "System.Double");
            AddNewDataColumn(dt, "Pad1Name", "System.String");
            AddNewDataColumn(dt, "Pad1", "System.Double");
            AddNewDataColumn(dt, "Pad2Name", "System.String");
            AddNewDataColumn(dt, "Pad2", "System.Double");
            AddNewDataColumn(dt, "Pad3Name", "System.String");
            AddNewDataColumn(dt, "Pad3", "System.Double");
            AddNewDataColumn(dt, "Pad4Name", "System.String");
            AddNewDataColumn(dt, "Pad4", "System.Double");

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// The only table without an ID column, so no relation can use it as a parent and its rows
        /// get no generated key. Region is a String here but an Int32 in XSCells, so matching the
        /// two needs a conversion.
        /// </summary>
        public void BuildStationEquationsTable()
        {
            DataTable dt = new DataTable("StationEquations");

            AddNewDataColumn(dt, "Region", "System.String");
            AddNewDataColumn(dt, "staAhead", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "staBack", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "staInternal", "System.Double", false, false, false, true, 0.0);

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// S1 and S2 each repeat one identical block of columns, followed by a block for the pipe
        /// itself.
        /// </summary>
        public void BuildPipeRunsTable()
        {
            DataTable dt = new DataTable("PipeRuns");

            AddNewDataColumn(dt, "ID", "System.Int32", true, true, true);
            AddNewDataColumn(dt, "RunLabel", "System.String");
            AddNewDataColumn(dt, "PlotLabel", "System.String");
            AddNewDataColumn(dt, "FIN", "System.String");
            AddNewDataColumn(dt, "RelativeFilepath", "System.String");
            AddNewDataColumn(dt, "ModelName", "System.String");

            AddNewDataColumn(dt, "S1ID", "System.Int32");
            AddNewDataColumn(dt, "S1Label", "System.String");
            // The elevations and master-range coordinates default to 0.0.
            AddNewDataColumn(dt, "S1Top", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S1FlowLine", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S1Bottom", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S1MasterRangeLow_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S1MasterRangeLow_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S1MasterRangeLow_z", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S1MasterRangeHigh_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S1MasterRangeHigh_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S1MasterRangeHigh_z", "System.Double", false, false, false, true, 0.0);
            // The internal-range columns are Int64 with no default, unlike the Double master-range
            // columns beside them, so unset ones remain DBNull.
            AddNewDataColumn(dt, "S1InternalRangeLow_x", "System.Int64");
            AddNewDataColumn(dt, "S1InternalRangeLow_y", "System.Int64");
            AddNewDataColumn(dt, "S1InternalRangeLow_z", "System.Int64");
            AddNewDataColumn(dt, "S1InternalRangeHigh_x", "System.Int64");
            AddNewDataColumn(dt, "S1InternalRangeHigh_y", "System.Int64");
            AddNewDataColumn(dt, "S1InternalRangeHigh_z", "System.Int64");

            // Same names, types and defaults as the S1 block above, with the S2 prefix.
            AddNewDataColumn(dt, "S2ID", "System.Int32");
            AddNewDataColumn(dt, "S2Label", "System.String");
            AddNewDataColumn(dt, "S2Top", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S2FlowLine", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S2Bottom", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S2MasterRangeLow_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S2MasterRangeLow_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S2MasterRangeLow_z", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S2MasterRangeHigh_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S2MasterRangeHigh_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S2MasterRangeHigh_z", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "S2InternalRangeLow_x", "System.Int64");
            AddNewDataColumn(dt, "S2InternalRangeLow_y", "System.Int64");
            AddNewDataColumn(dt, "S2InternalRangeLow_z", "System.Int64");
            AddNewDataColumn(dt, "S2InternalRangeHigh_x", "System.Int64");
            AddNewDataColumn(dt, "S2InternalRangeHigh_y", "System.Int64");
            AddNewDataColumn(dt, "S2InternalRangeHigh_z", "System.Int64");

            // The pipe block holds the type as text and a size and length that default to 0.0. Its
            // start and end points use the same Double master / Int64 internal pairing as the
            // structure blocks.
            AddNewDataColumn(dt, "PipeType", "System.String");
            AddNewDataColumn(dt, "PipeSize", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "PipeLength", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "PipeMasterStart_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "PipeMasterStart_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "PipeMasterStart_z", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "PipeMasterEnd_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "PipeMasterEnd_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "PipeMasterEnd_z", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "PipeInternalStart_x", "System.Int64");
            AddNewDataColumn(dt, "PipeInternalStart_y", "System.Int64");
            AddNewDataColumn(dt, "PipeInternalStart_z", "System.Int64");
            AddNewDataColumn(dt, "PipeInternalEnd_x", "System.Int64");
            AddNewDataColumn(dt, "PipeInternalEnd_y", "System.Int64");
            AddNewDataColumn(dt, "PipeInternalEnd_z", "System.Int64");

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// Has an XSCELLID column, but no Define method in this class relates it to XSCells, so its
        /// values are not checked against XSCells IDs.
        /// </summary>
        public void BuildDrainageStructuresTable()
        {
            DataTable dt = new DataTable("DrainageStructures");

            AddNewDataColumn(dt, "ID", "System.Int32", true, true, true);
            AddNewDataColumn(dt, "TextValue", "System.String");
            AddNewDataColumn(dt, "RelativeFilepath", "System.String");
            AddNewDataColumn(dt, "ModelName", "System.String");
            AddNewDataColumn(dt, "DrawingType", "System.String");
            AddNewDataColumn(dt, "XSCELLID", "System.Int32");
            AddNewDataColumn(dt, "MasterRangeLow_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "MasterRangeLow_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "MasterRangeLow_z", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "MasterRangeHigh_x", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "MasterRangeHigh_y", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "MasterRangeHigh_z", "System.Double", false, false, false, true, 0.0);
            AddNewDataColumn(dt, "InternalRangeLow_x", "System.Int64");
            AddNewDataColumn(dt, "InternalRangeLow_y", "System.Int64");
            AddNewDataColumn(dt, "InternalRangeLow_z", "System.Int64");
            AddNewDataColumn(dt, "InternalRangeHigh_x", "System.Int64");
            AddNewDataColumn(dt, "InternalRangeHigh_y", "System.Int64");
            AddNewDataColumn(dt, "InternalRangeHigh_z", "System.Int64");

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// Every column except ID is a String, so stations, elevations, lengths and diameters are
        /// stored as text and the table does no numeric conversion or validation.
        /// </summary>
        public void BuildDrainageStormDrainSpreadsheetTable()
        {
            DataTable dt = new DataTable("DrainageStormDrainSpreadsheet");

            AddNewDataColumn(dt, "ID", "System.Int32", true, true, true);
            AddNewDataColumn(dt, "Station", "System.String");
            AddNewDataColumn(dt, "Offset", "System.String");
            AddNewDataColumn(dt, "Side", "System.String");
            AddNewDataColumn(dt, "Structure1", "System.String");
            AddNewDataColumn(dt, "Structure2", "System.String");
            AddNewDataColumn(dt, "TopElev", "System.String");
            AddNewDataColumn(dt, "Length", "System.String");
            AddNewDataColumn(dt, "FlowLine1", "System.String");
            AddNewDataColumn(dt, "FlowLine2", "System.String");
            AddNewDataColumn(dt, "Diameter", "System.String");

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// Parent of AlignmentPoints through ID; Start_Station has no default.
        /// </summary>
        public void BuildAlignmentsTable()
        {
            DataTable dt = new DataTable("Alignments");

            AddNewDataColumn(dt, "ID", "System.Int32", true, true, true);
            AddNewDataColumn(dt, "Alignment_Name", "System.String");
            AddNewDataColumn(dt, "Start_Station", "System.Double");

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// Rows attach to Alignments through Alignment_ID, with PointSeq a plain Int32 as in
        /// LinePoints.
        /// </summary>
        public void BuildAlignmentPointsTable()
        {
            DataTable dt = new DataTable("AlignmentPoints");

            AddNewDataColumn(dt, "ID", "System.Int32", true, true, true);
            AddNewDataColumn(dt, "Alignment_ID", "System.Int32");
            AddNewDataColumn(dt, "PointSeq", "System.Int32");
            AddNewDataColumn(dt, "Internal_x", "System.Double");
            AddNewDataColumn(dt, "Internal_y", "System.Double");
            AddNewDataColumn(dt, "Internal_z", "System.Double");

            App.XsDataSet.Tables.Add(dt);
        }

        /// <summary>
        /// Needs XSCells and SurfaceLines to be built first: Tables[name] returns null for a
        /// missing table and the Columns lookup then throws. This DataRelation constructor also
        /// creates constraints, a unique one on the parent ID and a foreign-key one on the child
        /// column, whose default rules cascade deletes and key updates from parent rows to child
        /// rows.
        /// </summary>
        public void DefineSurfaceLinesRelation()
        {
            DataColumn col1 = App.XsDataSet.Tables["XSCells"].Columns["ID"];
            DataColumn col2 = App.XsDataSet.Tables["SurfaceLines"].Columns["XSCell_ID"];
            DataRelation dr = new DataRelation("SurfaceLinesRelation", col1, col2);

            App.XsDataSet.Relations.Add(dr);
        }

        /// <summary>
        /// With this and DefineSurfaceLinesRelation in place, deleting an XSCells row cascades
        /// through its SurfaceLines rows to their LinePoints rows.
        /// </summary>
        public void DefineLinePointsRelation()
        {
            DataColumn col1 = App.XsDataSet.Tables["SurfaceLines"].Columns["ID"];
            DataColumn col2 = App.XsDataSet.Tables["LinePoints"].Columns["Line_ID"];
            DataRelation dr = new DataRelation("LinePointsRelation", col1, col2);

            App.XsDataSet.Relations.Add(dr);
        }

        /// <summary>
        /// Makes SurfaceLines.ID the parent of a second table; requires SurfaceLines and
        /// DigitizerLineData to exist.
        /// </summary>
        public void DefineDigitizerLineDataRelation()
        {
            DataColumn col1 = App.XsDataSet.Tables["SurfaceLines"].Columns["ID"];
            DataColumn col2 = App.XsDataSet.Tables["DigitizerLineData"].Columns["Line_ID"];
            DataRelation dr = new DataRelation("DigitizerLineDataRelation", col1, col2);

            App.XsDataSet.Relations.Add(dr);
        }

        /// <summary>
        /// Requires XSCells and EmbankmentDensityLogRuns to be built.
        /// </summary>
        public void DefineEmbankmentDensityLogRunsRelation()
        {
            DataColumn col1 = App.XsDataSet.Tables["XSCells"].Columns["ID"];
            DataColumn col2 = App.XsDataSet.Tables["EmbankmentDensityLogRuns"].Columns["XSCell_ID"];
            DataRelation dr = new DataRelation("EmbankmentDensityLogRunsRelation", col1, col2);

            App.XsDataSet.Relations.Add(dr);
        }

        /// <summary>
        /// The parent here is EmbankmentTypicalSectionData, not XSCells. Once both embankment
        /// relations exist, a log-run row must satisfy both foreign keys, and deleting a
        /// typical-section row cascades to its log runs.
        /// </summary>
        public void DefineEmbankmentTypicalSectionDataRelation()
        {
            DataColumn col1 = App.XsDataSet.Tables["EmbankmentTypicalSectionData"].Columns["ID"];
            DataColumn col2 = App.XsDataSet.Tables["EmbankmentDensityLogRuns"].Columns["EmbankmentSection_ID"];
            DataRelation dr = new DataRelation("EmbankmentTypicalSectionDataRelation", col1, col2);

            App.XsDataSet.Relations.Add(dr);
        }

        /// <summary>
        /// Requires XSCells and ReferenceElements. A ReferenceElements row with a non-null
        /// XSCell_ID must then match an existing XSCells ID.
        /// </summary>
        public void DefineReferenceElementsRelation()
        {
            DataColumn col1 = App.XsDataSet.Tables["XSCells"].Columns["ID"];
            DataColumn col2 = App.XsDataSet.Tables["ReferenceElements"].Columns["XSCell_ID"];
            DataRelation dr = new DataRelation("ReferenceElementsRelation", col1, col2);

            App.XsDataSet.Relations.Add(dr);
        }

        /// <summary>
        /// Requires Alignments and AlignmentPoints. It is independent of the XSCells hierarchy, so
        /// it can be defined in any order relative to the other relations.
        /// </summary>
        public void DefineAlignmentPointsRelation()
        {
            DataColumn col1 = App.XsDataSet.Tables["Alignments"].Columns["ID"];
            DataColumn col2 = App.XsDataSet.Tables["AlignmentPoints"].Columns["Alignment_ID"];
            DataRelation dr = new DataRelation("AlignmentPointsRelation", col1, col2);

            App.XsDataSet.Relations.Add(dr);
        }

        /// <summary>
        /// Basic overload: a writable, non-unique, non-incrementing column whose type comes from
        /// Type.GetType on the full type name. AllowDBNull and DefaultValue keep their defaults, so
        /// values start as DBNull.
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
        /// Builds a computed column. Its type is always String whatever datatype says, and setting
        /// Expression makes each value derived from the row rather than stored, so it cannot be
        /// written directly.
        /// </summary>
        private void AddNewDataColumn(DataTable dt, string name, string datatype, string expression)
        {
            DataColumn dc = new DataColumn();

            dc.DataType = System.Type.GetType("System.String");
            dc.ColumnName = name;
            dc.Expression = expression;
            dc.AutoIncrement = false;
            dc.Unique = false;

            dt.Columns.Add(dc);
        }

        /// <summary>
        /// Called for every ID column with true, true, true. It leaves AllowDBNull and DefaultValue
        /// unchanged, and auto-increment fills the value when a row is added.
        /// </summary>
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

        /// <summary>
        /// Full overload: it sets DataType first so the DefaultValue assigned afterwards is taken
        /// against the column type. Every caller passes allow_null true with a default of 0.0 or 0.
        /// </summary>
        private void AddNewDataColumn(DataTable dt, string name, string datatype, bool auto_increment, bool read_only, bool unique, bool allow_null, object default_value)
        {
            DataColumn dc = new DataColumn();

            dc.DataType = System.Type.GetType(datatype);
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
