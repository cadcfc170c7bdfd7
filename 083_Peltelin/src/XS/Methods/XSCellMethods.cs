/*
 * Loads cross-section cells and the surface lines drawn in them into the tables of App.XsDataSet.
 * It then labels those lines for each embankment typical section, and for every cell a section
 * covers it finds a proposed and an existing critical point and their elevations. Data arrives as
 * XML strings from App.SendMessage and is written row by row through DataViews over the XSCells,
 * ReferenceElements, SurfaceLines, LinePoints, EmbankmentTypicalSectionData and
 * EmbankmentDensityLogRuns tables. Data dependencies fix the call order: LoadXSCellsFromDGN, then
 * RetreiveSurfaceLinesFromDGN, then LabelEmbankmentSurfaceLines, which clears the density log and
 * calls CalculateCriticalPoints once per covered cell; the Find* helpers fill break points in
 * priority order for that calculation. Tables are linked only through ID columns (XSCell_ID,
 * Line_ID, EmbankmentSection_ID), so every step filters by those IDs instead of holding row
 * references.
 */
using System;
using System.Linq;
using System.Xml;
using System.Data;

namespace Peltelin.XS.Methods
{
    /// <summary>
    /// Holds no state besides the App reference; every method reads and writes the shared tables in
    /// App.XsDataSet, so each result depends on what earlier calls left there.
    /// </summary>
    class XSCellMethods
    {
        /// <summary>
        /// Shared application object; it supplies the DataSet, SendMessage, station formatting,
        /// LineGapTolerance, the elevation buffers and XsRatioValue used throughout.
        /// </summary>
        Application App;

        internal XSCellMethods(Application app)
        {
            App = app;
        }

        /// <summary>
        /// Adds an XSCells row for each cell in the XML reply that is not yet in the table, stores
        /// its two reference lines through StoreCurrentReferencePts, and returns how many rows were
        /// added. A cell counts as present when station value, region, alignment, relative path and
        /// model name all match, so a second call with the same reply adds nothing and returns 0.
        /// xs_ratio is passed unchanged into each new ReferenceElements row.
        /// </summary>
        internal int LoadXSCellsFromDGN(int xs_ratio)
        {
            // Both reference objects are created once and reused for every new cell; every field
            // is reassigned before StoreCurrentReferencePts copies it, so no values carry over
            // from one cell to the next.
            Application.ReferenceElement offset_ref = new Application.ReferenceElement();
            Application.ReferenceElement elevation_ref = new Application.ReferenceElement();

            int num_added;
            int ID;
            num_added = 0;

            string mstn_xscells_xml;
            // The reply must be well-formed XML with XSCELL elements under an XSCELLS root, or
            // LoadXml throws before any row is added.
            mstn_xscells_xml = App.SendMessage("GetGeopakXSCells");
            XmlDocument docXmlXscells = new XmlDocument();
            docXmlXscells.LoadXml(mstn_xscells_xml);

            XmlNodeList xsnodes;
            xsnodes = docXmlXscells.SelectNodes("/XSCELLS/XSCELL");
            string misavan_name, station, reg_id, elev, path, model_name;
            string criteria;

            foreach (XmlNode xsnode in xsnodes)
            {
                // Attributes are read as strings; region, station and elevation are converted to
                // numbers later, and only for cells that turn out to be new.
                misavan_name = Helpers.XmlHelper.GetAttributeValue(xsnode, "alignment");
                station = Helpers.XmlHelper.GetAttributeValue(xsnode, "station");
                reg_id = Helpers.XmlHelper.GetAttributeValue(xsnode, "region");
                elev = Helpers.XmlHelper.GetAttributeValue(xsnode, "elevation");
                path = Helpers.XmlHelper.GetAttributeValue(xsnode, "relativepath");
                model_name = Helpers.XmlHelper.GetAttributeValue(xsnode, "modelname");

                // A cell with an empty region value is filed under region 0, which keeps the
                // Convert.ToInt32 below and the region filter working.
                if (reg_id.Length < 1)
                {
                    reg_id = "0";
                }

                // Duplicate test: the station is compared by its numeric value from
                // ConvertStationTextToValue, not by its text, so two spellings of one station
                // match. Single quotes in the text fields are doubled because each value sits
                // inside a quoted literal of the RowFilter expression.
                criteria = "Station = '" + App.FormatMethods.ConvertStationTextToValue(station).ToString()+"'";
                criteria += "AND Region = '" + reg_id.Replace("'", "''") + "' ";
                criteria += "AND Alignment = '" + misavan_name.Replace("'", "''") + "'";
                criteria += "AND RelativeFilepath = '" + path.Replace("'", "''") + "'";
                criteria += "AND ModelName = '" + model_name.Replace("'", "''") + "'";
                
                // A fresh view per cell also sees rows added for earlier cells in this same loop,
                // so a cell listed twice in one reply is added only once.
                DataView view_lookup = new DataView(App.XsDataSet.Tables["XSCells"]);
                view_lookup.RowFilter = criteria;

                if (view_lookup.Count <= 0)
                {
                    num_added++;

                    // AddNew on the filtered view creates the row; its ID column must already hold
                    // a value here, because it is read before any field is set and becomes the
                    // XSCell_ID key of the reference row. EndEdit commits the row to the table.
                    DataRowView row = view_lookup.AddNew();
                    ID = Convert.ToInt32(row["ID"].ToString());
                    row["RelativeFilepath"] = path;
                    row["ModelName"] = model_name;
                    row["Alignment"] = misavan_name;
                    row["Region"] = Convert.ToInt32(reg_id);
                    row["Station"] = App.FormatMethods.ConvertStationTextToValue(station);
                    row.EndEdit();

                    // Elevation reference line: its text and baseline value come from the cell's
                    // elevation attribute, and its ends from points order 1 and 2 of the Elevation
                    // line string. CalculateCriticalPoints later turns drawing y into elevation
                    // relative to ElevationStart_y and this baseline value.
                    elevation_ref.text = elev;
                    elevation_ref.baseline_value = Convert.ToDouble(elev);
                    elevation_ref.start_X = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(xsnode, "./Elevation/LineStringData/Point[@order='1']", "x"));
                    elevation_ref.start_Y = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(xsnode, "./Elevation/LineStringData/Point[@order='1']", "y"));
                    elevation_ref.start_Z = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(xsnode, "./Elevation/LineStringData/Point[@order='1']", "z"));
                    elevation_ref.end_X = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(xsnode, "./Elevation/LineStringData/Point[@order='2']", "x"));
                    elevation_ref.end_Y = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(xsnode, "./Elevation/LineStringData/Point[@order='2']", "y"));
                    elevation_ref.end_Z = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(xsnode, "./Elevation/LineStringData/Point[@order='2']", "z"));
                    elevation_ref.point_defined = true;

                    // Offset reference line: the baseline is fixed at 0 with text "0", and the
                    // ends come from points order 1 and 2 of the Offset line string.
                    offset_ref.text = "0";
                    offset_ref.baseline_value = 0.0;
                    offset_ref.start_X = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(xsnode, "./Offset/LineStringData/Point[@order='1']", "x"));
                    offset_ref.start_Y = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(xsnode, "./Offset/LineStringData/Point[@order='1']", "y"));
                    offset_ref.start_Z = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(xsnode, "./Offset/LineStringData/Point[@order='1']", "z"));
                    offset_ref.end_X = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(xsnode, "./Offset/LineStringData/Point[@order='2']", "x"));
                    offset_ref.end_Y = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(xsnode, "./Offset/LineStringData/Point[@order='2']", "y"));
                    offset_ref.end_Z = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(xsnode, "./Offset/LineStringData/Point[@order='2']", "z"));
                    offset_ref.point_defined = true;

                    // Called only for new cells, so the reference rows of cells already in the
                    // table are not touched.
                    StoreCurrentReferencePts(ID, xs_ratio, offset_ref, elevation_ref);
                }
            }
            return num_added;
        }

        /// <summary>
        /// Replaces the ReferenceElements row of one cell. Every existing row with that XSCell_ID
        /// is deleted, then one row is written with the offset line, the elevation line and
        /// xs_ratio. Keeping exactly one row per cell is what lets RetreiveSurfaceLinesFromDGN and
        /// CalculateCriticalPoints read row 0 of a filtered view as the cell's reference.
        /// </summary>
        internal void StoreCurrentReferencePts(int xscell_index, int xs_ratio, Application.ReferenceElement offset_line, Application.ReferenceElement elevation_line)
        {
            int i;
            int count;

            DataView refview = new DataView(App.XsDataSet.Tables["ReferenceElements"]);
            refview.RowFilter = "XSCell_ID = '" + xscell_index.ToString() + "'";
            count = refview.Count;
            // Deleting at index 0 count times works because each deleted row drops out of the
            // view, which by default shows current rows only, so the next match moves to index 0.
            // The count is taken before the loop because refview.Count shrinks with each delete.
            for (i = 0; i < count; i++)
            {
                refview.Delete(0);
            }

            // The new row goes through the same view after the old ones are gone; its XSCell_ID
            // matches the filter, so afterwards the view shows exactly this one row.
            DataRowView reference_row = refview.AddNew();
            reference_row["XSCell_ID"] = xscell_index;
            reference_row["OffsetText"] = offset_line.text;
            reference_row["OffsetValue"] = offset_line.baseline_value;
            reference_row["OffsetStart_x"] = offset_line.start_X;
            reference_row["OffsetStart_y"] = offset_line.start_Y;
            reference_row["OffsetStart_z"] = offset_line.start_Z;
            reference_row["OffsetEnd_x"] = offset_line.end_X;
            reference_row["OffsetEnd_y"] = offset_line.end_Y;
            reference_row["OffsetEnd_z"] = offset_line.end_Z;
            reference_row["ElevationText"] = elevation_line.text;
            reference_row["ElevationValue"] = elevation_line.baseline_value;
            reference_row["ElevationStart_x"] = elevation_line.start_X;
            reference_row["ElevationStart_y"] = elevation_line.start_Y;
            reference_row["ElevationStart_z"] = elevation_line.start_Z;
            reference_row["ElevationEnd_x"] = elevation_line.end_X;
            reference_row["ElevationEnd_y"] = elevation_line.end_Y;
            reference_row["ElevationEnd_z"] = elevation_line.end_Z;
            reference_row["HorzToVert_Ratio"] = xs_ratio;
            reference_row.EndEdit();

        }

        /// <summary>
        /// For every cell in XSCells, asks App.SendMessage for the surface lines inside a search
        /// rectangle around the cell's elevation reference line, once per Criteria element in
        /// criteria_xml. Each returned line is stored as one SurfaceLines row plus LinePoints rows
        /// in left-to-right order. Each stored line starts with Designation "Ignored" and with its
        /// bounding box, which LabelEmbankmentSurfaceLines and the Find* helpers use to pick lines.
        /// Existing SurfaceLines rows are not removed here, so each run appends to whatever is
        /// already stored.
        /// </summary>
        internal void RetreiveSurfaceLinesFromDGN(string criteria_xml)
        {
            // The working dialog is shown before any work and closed only after every cell and
            // criterion has been processed.
            App.WorkingDialog = new BRIVABEX.Dialogs.WorkingDialog.WorkingDialogThreadWrapper();
            App.WorkingDialog.Show();

            int ind;

            XmlDocument xmldoc_criteria = new XmlDocument();
            // criteria_xml must have a CriteriaList root; its max_gap attribute and each Criteria
            // child element are copied verbatim into every request.
            xmldoc_criteria.LoadXml(criteria_xml);

            // The view has no filter, so cells are processed in table order. Every cell is
            // expected to have its ReferenceElements row, stored by LoadXSCellsFromDGN, because
            // refview[0] is read directly.
            DataView view = new DataView(App.XsDataSet.Tables["XSCells"]);

            for (ind = 0; ind < view.Count; ind++)
            {
                int xscell_id = Convert.ToInt32(view[ind]["ID"].ToString());
                string model_name = view[ind]["ModelName"].ToString();

                DataView refview = new DataView(App.XsDataSet.Tables["ReferenceElements"]);
                refview.RowFilter = "XSCell_ID = '" + xscell_id.ToString() + "'";

                // Search rectangle: it is widened by 5% of the elevation line's x-span on each
                // side and reaches XsBufferAboveElev above and XsBufferBelowElev below the line's
                // start y. Example: ElevationStart_x 100, ElevationEnd_x 300, start y 500 and
                // buffers 40 and 60 give line_extend_x 10 and corners (90, 540), (90, 440), (310,
                // 440), (310, 540).
                double line_extend_x = (Convert.ToDouble(refview[0]["ElevationEnd_x"].ToString()) - Convert.ToDouble(refview[0]["ElevationStart_x"].ToString())) * 0.05;
                double startx = Convert.ToDouble(refview[0]["ElevationStart_x"].ToString()) - line_extend_x;
                double starty = Convert.ToDouble(refview[0]["ElevationStart_y"].ToString()) + App.XsBufferAboveElev;

                // The corners are numbered so that point orders 1 to 4 run left-top, left-bottom,
                // right-bottom, right-top; all z values are sent as 0.0.
                double endx = startx;
                double endy = Convert.ToDouble(refview[0]["ElevationStart_y"].ToString());
                endy -= App.XsBufferBelowElev;

                double end2x = Convert.ToDouble(refview[0]["ElevationEnd_x"].ToString());
                end2x += line_extend_x;

                double end2y = endy;
                double start2x = end2x;
                double start2y = starty;
                // max_gap is read as raw text from the CriteriaList root and placed in the request
                // attribute unchanged, the same for every cell.
                string max_gap = Helpers.XmlHelper.GetAttributeValue(xmldoc_criteria, "/CriteriaList", "max_gap");

                XmlNodeList criterialist;
                criterialist = xmldoc_criteria.SelectNodes("/CriteriaList/Criteria");
                string criteria_name;
                string request_text;
                string mstn_returns;

                // One request per criterion: the criterion's name becomes the Surface value of
                // every line that request returns, which is how later code tells Ground_EX,
                // Ground_PX, CurbGtr_PX and the other surfaces apart.
                foreach (XmlNode criterianode in criterialist)
                {
                    criteria_name = Helpers.XmlHelper.GetAttributeValue(criterianode, "name");

                    // The request wraps the criterion, the model id, max_gap and the four
                    // rectangle corners. The reply is read back from the same
                    // GetSurfaceLines/Lines path, one Line element per surface line.
                    request_text = "<GetSurfaceLines>";
                    request_text += "<SearchCriteria model_id='" + model_name + "' max_gap='" + max_gap + "' >";
                    request_text += criterianode.OuterXml;
                    request_text += "<Vertices>";
                    request_text += "<Point order='1' x='" + startx.ToString() + "' y='" + starty.ToString() + "' z='0.0' />";
                    request_text += "<Point order='2' x='" + endx.ToString() + "' y='" + endy.ToString() + "' z='0.0' />";
                    request_text += "<Point order='3' x='" + end2x.ToString() + "' y='" + end2y.ToString() + "' z='0.0' />";
                    request_text += "<Point order='4' x='" + start2x.ToString() + "' y='" + start2y.ToString() + "' z='0.0' />";
                    request_text += "</Vertices>";
                    request_text += "</SearchCriteria>";
                    request_text += "<Lines/>";
                    request_text += "</GetSurfaceLines>";

                    // The message name is prefixed to the request text, separated by a colon.
                    mstn_returns = App.SendMessage("BuildSurfaceLine:" + request_text);

                    XmlDocument docLines = new XmlDocument();
                    docLines.LoadXml(mstn_returns);

                    XmlNodeList lines_list;
                    lines_list = docLines.SelectNodes("/GetSurfaceLines/Lines/Line");

                    foreach (XmlNode linenode in lines_list)
                    {
                        // Each returned line gets its own SurfaceLines row. The generated ID is
                        // read right after AddNew so the LinePoints rows below can carry it as
                        // Line_ID before the line's bounds are known.
                        DataView view_surface = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
                        DataRowView surface_row = view_surface.AddNew();
                        int new_ID = Convert.ToInt32(surface_row["ID"].ToString());

                        surface_row["XSCell_ID"] = xscell_id;
                        surface_row["Surface"] = criteria_name;
                        surface_row.EndEdit();

                        DataView view_line_points = new DataView(App.XsDataSet.Tables["LinePoints"]);

                        XmlNodeList pointslist;
                        pointslist = linenode.SelectNodes("LineStringData/Point");

                        int ind3;
                        double prev_x;
                        double prev_y;
                        double prev_z;
                        double min_x;
                        double min_y;
                        double min_z;
                        double max_x;
                        double max_y;
                        double max_z;

                        bool reverse_oder;

                        ind3 = 0;
                        prev_x = 0.0;
                        prev_y = 0.0;
                        prev_z = 0.0;
                        min_x = 0.0;
                        min_y = 0.0;
                        min_z = 0.0;
                        max_x = 0.0;
                        max_y = 0.0;
                        max_z = 0.0;
                        reverse_oder = false;

                        // Points are stored left to right: if the first point has a larger x than
                        // the last, PointSeq numbers are assigned in reverse. A line with zero or
                        // one point keeps its order.
                        if (pointslist.Count > 1)
                        {
                            if (Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(pointslist.Item(0), "x")) > Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(pointslist.Item(pointslist.Count - 1), "x")))
                            {
                                reverse_oder = true;
                            }
                        }

                        // One pass both writes the LinePoints rows and accumulates the bounding
                        // box.
                        foreach (XmlNode pointnode in pointslist)
                        {
                            int ord;

                            double x = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(pointnode, "x"));
                            double y = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(pointnode, "y"));
                            double z = Convert.ToDouble(Helpers.XmlHelper.GetAttributeValue(pointnode, "z"));


                            // Only a point equal in x, y and z to the previously kept point is
                            // dropped; equal points that are not adjacent are both kept.
                            if (ind3 > 0)
                            {
                                if ((x == prev_x) && (y == prev_y) && (z == prev_z))
                                {
                                    continue;
                                }

                                if (x < min_x)
                                {
                                    min_x = x;
                                }
                                if (y < min_y)
                                {
                                    min_y = y;
                                }
                                if (z < min_z)
                                {
                                    min_z = z;
                                }
                                if (x > max_x)
                                {
                                    max_x = x;
                                }
                                if (y > max_y)
                                {
                                    max_y = y;
                                }
                                if (z > max_z)
                                {
                                    max_z = z;
                                }

                            }
                            else
                            {
                                // The first point seeds both minimum and maximum, so the box is
                                // right even when every coordinate is negative; the 0.0 starting
                                // values survive only for a line with no points.
                                min_x = x;
                                min_y = y;
                                min_z = z;
                                max_x = x;
                                max_y = y;
                                max_z = z;
                            }

                            prev_x = x;
                            prev_y = y;
                            prev_z = z;

                            // ind3 counts kept points. In forward order the sequence is 1, 2, 3
                            // and so on; in reverse order it is Count - ind3 + 1, using the XML
                            // point count. Example with 4 points, reversed: the kept points get 4,
                            // 3, 2, 1. Readers in this file sort by PointSeq and then index by
                            // position, so only the order of the numbers matters.
                            ind3++;
                            if (reverse_oder)
                            {
                                ord = (pointslist.Count - ind3 + 1);
                            }
                            else
                            {
                                ord = ind3;
                            }
                            DataRowView point_row = view_line_points.AddNew();
                            point_row["Line_ID"] = new_ID;
                            point_row["PointSeq"] = ord;
                            // Offset and Elevation start at 0.0; only the drawing coordinates are
                            // filled here.
                            point_row["Offset"] = 0.0;
                            point_row["Elevation"] = 0.0;
                            point_row["x"] = x;
                            point_row["y"] = y;
                            point_row["z"] = z;
                            point_row.EndEdit();
                        }

                        // Line_Length is the horizontal extent only, max_x - min_x, not the length
                        // along the line. Example: points (10, 5), (14, 2), (12, 7) give 4.
                        double line_length = max_x - min_x;

                        // The row was committed with only XSCell_ID and Surface. The bounds are
                        // written in a second edit because they are known only after every point
                        // has been read. "Ignored" is the default that LabelEmbankmentSurfaceLines
                        // later overrides.
                        surface_row.BeginEdit();
                        surface_row["Designation"] = "Ignored";
                        surface_row["Line_Length"] = line_length;
                        surface_row["Min_x"] = min_x;
                        surface_row["Min_y"] = min_y;
                        surface_row["Min_z"] = min_z;
                        surface_row["Max_x"] = max_x;
                        surface_row["Max_y"] = max_y;
                        surface_row["Max_z"] = max_z;
                        surface_row.EndEdit();
                    }
                }
            }
            App.WorkingDialog.Close();
        }

        /// <summary>
        /// Rebuilds the EmbankmentDensityLogRuns table and the Designation of every surface line
        /// from the typical sections. All density rows are deleted and all designations reset to
        /// "Ignored". Then, for each section and each cell of its alignment inside the section's
        /// region/station range, the existing ground, proposed surface and vertical lines are
        /// labelled, one density row is added and CalculateCriticalPoints runs. Where sections
        /// overlap, a cell gets one density row per covering section, and a label from an earlier
        /// section stays unless a later section relabels that line.
        /// </summary>
        internal void LabelEmbankmentSurfaceLines()
        {
            App.WorkingDialog = new BRIVABEX.Dialogs.WorkingDialog.WorkingDialogThreadWrapper();
            App.WorkingDialog.Show();

            int ind;

            // Deleting from the last index down keeps the remaining indices valid while the view
            // shrinks.
            DataView cleardensity = new DataView(App.XsDataSet.Tables["EmbankmentDensityLogRuns"]);
            int ind4;
            for (ind4 = cleardensity.Count - 1; ind4 >= 0; ind4--)
            {
                cleardensity.Delete(ind4);
            }

            // Reset pass: every SurfaceLines row goes back to "Ignored", so labels from earlier
            // runs cannot match the Designation filters below or in the Find* helpers. The same
            // view is then reused with changing RowFilter and Sort values; a Sort set in one step
            // stays in force until a later step replaces it.
            DataView view_surfaces = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            ind = 0;
            {
                for (; ind < view_surfaces.Count; ind++)
                {
                    view_surfaces[ind].BeginEdit();
                    view_surfaces[ind]["Designation"] = "Ignored";
                    view_surfaces[ind].EndEdit();
                }
            }

            // Sections are processed in table order; each one brings its own alignment, cell range
            // and limit type.
            DataView view_te = new DataView(App.XsDataSet.Tables["EmbankmentTypicalSectionData"]);
            for (int ind3 = 0; ind3 < view_te.Count; ind3++)
            {
                
                string limit_type = view_te[ind3]["LimitType"].ToString();
                int begin_reg = Convert.ToInt32(view_te[ind3]["BeginRegion"].ToString());
                int end_reg = Convert.ToInt32(view_te[ind3]["EndRegion"].ToString());
                double begin_sta = Convert.ToDouble(view_te[ind3]["BeginStation"].ToString());
                double end_sta = Convert.ToDouble(view_te[ind3]["EndStation"].ToString());

                // Sorting by Region then Station lets the loop skip cells before the section's
                // start and stop at the first cell past its end. Example: for a range from region
                // 1 station 1000 to region 2 station 500, cells (0, 800) and (1, 900) are skipped,
                // (1, 1200) and (2, 400) are processed, and (2, 600) ends the loop.
                DataView view_xscells = new DataView(App.XsDataSet.Tables["XSCells"]);
                string criteria = "Alignment = '" + view_te[ind3]["Alignment"].ToString().Replace("'", "''") + "'";
                view_xscells.RowFilter = criteria;
                view_xscells.Sort = "Region, Station";

                for (int ind2 = 0; ind2 < view_xscells.Count; ind2++)
                {
                    int reg_ind = Convert.ToInt32(view_xscells[ind2]["Region"].ToString());
                    double sta_val = Convert.ToDouble(view_xscells[ind2]["Station"].ToString());

                    if (reg_ind < begin_reg)
                    {
                        continue;
                    }

                    if (reg_ind > end_reg)
                    {
                        break;
                    }

                    if ((reg_ind == begin_reg) && (sta_val < begin_sta))
                    {
                        continue;
                    }

                    if ((reg_ind == end_reg) && (sta_val > end_sta))
                    {
                        break;
                    }


                    // Existing ground: of the cell's Ground_EX lines only the one with the
                    // smallest Min_x is labelled. CalculateCriticalPoints works only with this
                    // line and returns early without it.
                    view_surfaces.RowFilter = "XSCell_ID='" + view_xscells[ind2]["ID"].ToString() + "' AND Surface='Ground_EX'";
                    view_surfaces.Sort = "Min_x";
                    if (view_surfaces.Count > 0)
                    {
                        view_surfaces[0].BeginEdit();
                        view_surfaces[0]["Designation"] = "Existing Ground"; ;
                        view_surfaces[0].EndEdit();
                    }

                    // Limit types ending in "Sidewalk" label a Sidewalk_PX line instead of a
                    // roadway. "Right Sidewalk" takes the line with the largest Max_x and left
                    // types the one with the smallest Min_x; when there is a single line it is
                    // tagged "Universal". Any other sidewalk type keeps an empty tag and row 0,
                    // which gives "Sidewalk Proposed", the value FindSideWalkPoints matches for
                    // that case.
                    if (limit_type.EndsWith("Sidewalk"))
                    {
                        string tag;
                        int row;

                        tag = "";
                        row = 0;

                        view_surfaces.RowFilter = "XSCell_ID='" + view_xscells[ind2]["ID"].ToString() + "' AND Surface='Sidewalk_PX'";
                        if (limit_type == "Right Sidewalk")
                        {
                            view_surfaces.Sort = "Max_x";
                            if (view_surfaces.Count == 1)
                            {
                                tag = "Universal ";
                                row = 0;

                            }
                            else
                            {
                                tag = "Right ";
                                row = view_surfaces.Count - 1;
                            }

                        }
                        else
                        {
                            view_surfaces.Sort = "Min_x";
                            if (limit_type.StartsWith("Left"))
                            {
                                if (view_surfaces.Count == 1)
                                {
                                    tag = "Universal ";
                                    row = 0;
                                }
                                else
                                {
                                    tag = "Left ";
                                    row = 0;
                                }
                            }
                        }

                        // Nothing is labelled when the cell has no Sidewalk_PX line;
                        // CalculateCriticalPoints then finds no line and returns.
                        if (view_surfaces.Count > 0)
                        {
                            view_surfaces[row].BeginEdit();
                            view_surfaces[row]["Designation"] = tag + "Sidewalk Proposed";
                            view_surfaces[row].EndEdit();
                        }

                    }
                    else
                    {
                        // Roadway types: choose the Ground_PX line for the section's side, label
                        // it tag + "Proposed", and keep its Min_x and Max_x as the range in which
                        // vertical lines are sought. minx and maxx stay "0.0" when the cell has no
                        // Ground_PX line.
                        string minx;
                        string maxx;
                        string tag;
                        int row;
                        
                        minx = "0.0";
                        maxx = "0.0";
                        tag = "";
                        row = 0;

                        view_surfaces.RowFilter = "XSCell_ID='" + view_xscells[ind2]["ID"].ToString() + "' AND Surface='Ground_PX'";
                        // "Undivided" and "Left Roadway" take the leftmost Ground_PX line by
                        // Min_x, and "Right Roadway" takes the rightmost by Max_x; a single line
                        // is tagged "Universal Surface" in each case. A limit type matching none
                        // of the three leaves an empty tag and row 0 under the Min_x sort set for
                        // the existing ground, which gives the label "Proposed".
                        if (limit_type == "Undivided")
                        {
                            view_surfaces.Sort = "Min_x";
                            if (view_surfaces.Count == 1)
                            {
                                row = 0;
                                tag = "Universal Surface ";
                            }
                            else
                            {
                                row = 0;
                                tag = "Rdwy ";
                            }
                        }
                        if (limit_type == "Right Roadway")
                        {
                            view_surfaces.Sort = "Max_x";
                            if (view_surfaces.Count == 1)
                            {
                                row = 0;
                                tag = "Universal Surface ";
                            }
                            else
                            {
                                row = view_surfaces.Count - 1;
                                tag = "Rt Rdwy ";
                            }

                        }
                        if (limit_type == "Left Roadway")
                        {
                            view_surfaces.Sort = "Min_x";
                            if (view_surfaces.Count == 1)
                            {
                                row = 0;
                                tag = "Universal Surface ";
                            }
                            else
                            {
                                row = 0;
                                tag = "Lt Rdwy ";
                            }
                        }

                        if (view_surfaces.Count > 0)
                        {
                            view_surfaces[row].BeginEdit();
                            view_surfaces[row]["Designation"] = tag + "Proposed";
                            view_surfaces[row].EndEdit();

                            minx = view_surfaces[row]["Min_x"].ToString();
                            maxx = view_surfaces[row]["Max_x"].ToString();
                        }


                        // Second filter: Ground_PX and Base_PX lines whose whole x-range lies
                        // inside the range of the chosen proposed line. The bounds are the text
                        // forms of that line's Min_x and Max_x.
                        view_surfaces.RowFilter = "XSCell_ID='" + view_xscells[ind2]["ID"].ToString() + "' AND (Surface='Ground_PX' OR Surface='Base_PX')";
                        view_surfaces.RowFilter = view_surfaces.RowFilter + " AND Min_x>='" + minx + "' AND Max_x <= '" + maxx + "'";

                        view_surfaces.Sort = "Min_x";
                        int vert_top = -1;
                        int vert_bot = -1;
                        for (ind = 0; ind < view_surfaces.Count; ind++)
                        {
                            // A line whose Min_x and Max_x are equal, compared as text, is treated
                            // as vertical. In Min_x order the first vertical line becomes "Lt
                            // Vert" and the last becomes "Rt Vert"; with a single vertical line
                            // both labels go to the same row, and "Rt Vert" is the one that
                            // remains. CalculateCriticalPoints and FindLastResortBreakPoints look
                            // these labels up by their exact text.
                            if (view_surfaces[ind]["Min_x"].ToString() == view_surfaces[ind]["Max_x"].ToString())
                            {
                                if (vert_top == -1)
                                {
                                    vert_top = ind;
                                }
                                vert_bot = ind;
                            }
                        }

                        if (vert_top > -1)
                        {
                            view_surfaces[vert_top].BeginEdit();
                            view_surfaces[vert_top]["Designation"] = tag + "Lt Vert";
                            view_surfaces[vert_top].EndEdit();
                        }

                        if (vert_bot > -1)
                        {
                            view_surfaces[vert_bot].BeginEdit();
                            view_surfaces[vert_bot]["Designation"] = tag + "Rt Vert";
                            view_surfaces[vert_bot].EndEdit();
                        }

                    }

                    // One density row per processed cell and section. It is added before
                    // CalculateCriticalPoints, which fills it in and returns early when it cannot
                    // find it. cleardensity is reused because it still shows the whole table.
                    DataRowView density_row = cleardensity.AddNew();
                    density_row["XSCell_ID"] = Convert.ToInt32(view_xscells[ind2]["ID"].ToString());
                    density_row["EmbankmentSection_ID"] = Convert.ToInt32(view_te[ind3]["ID"].ToString());
                    density_row.EndEdit();

                    CalculateCriticalPoints(view_xscells[ind2]["ID"].ToString(), view_te[ind3]["ID"].ToString());

                }
            }

            App.WorkingDialog.Close();
        }

        /// <summary>
        /// Break points for sidewalk limit types. Both ends come from one Sidewalk_PX line: the one
        /// with the smallest Min_x whose Designation matches the limit type or is "Universal
        /// Sidewalk Proposed". The start is the line's first point and the end its last point in
        /// PointSeq order, and both are marked vertical, so CalculateCriticalPoints drops
        /// straight-down control lines. With no matching line every ref argument keeps the value
        /// passed in.
        /// </summary>
        void FindSideWalkPoints(ref bool start_vertical, ref bool end_vertical,  ref int start_point_index, ref int end_point_index, ref string line_id, string xscell_id, string limit_type)
        {

            DataView lp = new DataView(App.XsDataSet.Tables["LinePoints"]);

            // The right-sidewalk branch and the other branch differ only in which Designation
            // values they accept.
            if (limit_type == "Right Sidewalk")
            {

                DataView lines = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
                lines.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Sidewalk_PX' AND (Designation = 'Right Sidewalk Proposed' OR Designation = 'Universal Sidewalk Proposed')";
                lines.Sort = "Min_x";
                if (lines.Count > 0)
                {
                    line_id = lines[0]["ID"].ToString();
                    lp.RowFilter = "Line_ID = " + line_id;
                    lp.Sort = "PointSeq";
                    start_vertical = true;
                    end_vertical = true;
                    start_point_index = 0;
                    // end_point_index is -1 when the line has no points, which
                    // CalculateCriticalPoints treats as no result.
                    end_point_index = (lp.Count - 1);
                }
            }
            else
            {

                DataView lines = new DataView(App.XsDataSet.Tables["SurfaceLines"]);

                if (limit_type.StartsWith("Left"))
                {
                    lines.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Sidewalk_PX' AND (Designation = 'Left Sidewalk Proposed' OR Designation = 'Universal Sidewalk Proposed')";
                }
                else
                {
                    lines.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Sidewalk_PX' AND (Designation = 'Sidewalk Proposed' OR Designation = 'Universal Sidewalk Proposed')";
                }

                lines.Sort = "Min_x";
                if (lines.Count > 0)
                {
                    line_id = lines[0]["ID"].ToString();
                    lp.RowFilter = "Line_ID = " + line_id;
                    lp.Sort = "PointSeq";
                    start_vertical = true;
                    end_vertical = true;
                    start_point_index = 0;
                    end_point_index = (lp.Count - 1);
                }
            }
        }

        /// <summary>
        /// Moves (x, y, z) onto a proposed surface. It walks the Ground_PX, CurbGtr_PX,
        /// ShldrUnpaved_PX and Sidewalk_PX lines in Min_x order; for the first line whose x-range
        /// contains x and for which App.SendMessage returns a crossing, x, y and z are replaced by
        /// that crossing. The test line is vertical at x, runs from the line's Max_y down to its
        /// Min_y, and keeps the incoming z. When no line contains x, or every request returns an
        /// error, the values are left unchanged.
        /// </summary>
        void SidewalkOffsetPoints(ref double x,ref double y,ref double z, string xscell_id)
        {

            DataView lines = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            lines.RowFilter = "XSCell_ID = " + xscell_id + " AND (Surface = 'Ground_PX' OR Surface = 'CurbGtr_PX' OR Surface = 'ShldrUnpaved_PX' OR Surface = 'Sidewalk_PX')";
            lines.Sort = "Min_x";
            
            for(int i=0;i<lines.Count;i++)
            {

                double minx = Convert.ToDouble(lines[i]["Min_x"].ToString());
                double maxx = Convert.ToDouble(lines[i]["Max_x"].ToString());

                // Lines wholly left of x are skipped; because lines are sorted by Min_x, the first
                // line that starts right of x ends the search.
                if (maxx < x)
                {
                    continue;
                }

                if(minx > x)
                {
                    break;
                }
                
                    XmlDocument xmldoc_calc = null;
                    xmldoc_calc = new XmlDocument();
                    xmldoc_calc.LoadXml("<ControlLineCalc></ControlLineCalc>");
                    XmlNode parent = xmldoc_calc.SelectSingleNode("./ControlLineCalc");

                    // The candidate line's points go into the LineStringData typed "Ground_EX",
                    // the same slot CalculateCriticalPoints fills with the existing ground line;
                    // the vertical test line goes into the one typed "Control_Line".
                    XmlNode ln = Helpers.XmlHelper.CreateChildNode(parent, "LineStringData");
                    Helpers.XmlHelper.AppendAttribute(ln, "type", "Ground_EX");

                    DataView view_linepoints = new DataView(App.XsDataSet.Tables["LinePoints"]);
                    view_linepoints.RowFilter = "Line_ID = " + lines[i]["ID"].ToString();
                    view_linepoints.Sort = "PointSeq";

                    // Points are numbered from 1 in PointSeq order.
                    for (int ind2 = 1; ind2 < view_linepoints.Count + 1; ind2++)
                    {
                        XmlNode p = Helpers.XmlHelper.CreateChildNode(ln, "Point");
                        Helpers.XmlHelper.AppendAttribute(p, "order", ind2.ToString());
                        Helpers.XmlHelper.AppendAttribute(p, "x", view_linepoints[ind2 - 1]["x"].ToString());
                        Helpers.XmlHelper.AppendAttribute(p, "y", view_linepoints[ind2 - 1]["y"].ToString());
                        Helpers.XmlHelper.AppendAttribute(p, "z", view_linepoints[ind2 - 1]["z"].ToString());
                    }

                    XmlNode cl = Helpers.XmlHelper.CreateChildNode(parent, "LineStringData");
                    Helpers.XmlHelper.AppendAttribute(cl, "type", "Control_Line");

                    XmlNode start_point = Helpers.XmlHelper.CreateChildNode(cl, "Point");
                    Helpers.XmlHelper.AppendAttribute(start_point, "order", "1");
                    Helpers.XmlHelper.AppendAttribute(start_point, "x", x.ToString());
                    Helpers.XmlHelper.AppendAttribute(start_point, "y", lines[i]["Max_y"].ToString());
                    Helpers.XmlHelper.AppendAttribute(start_point, "z", z.ToString());

                    XmlNode end_point = Helpers.XmlHelper.CreateChildNode(cl, "Point");
                    Helpers.XmlHelper.AppendAttribute(end_point, "order", "2");
                    Helpers.XmlHelper.AppendAttribute(end_point, "x", x.ToString());
                    Helpers.XmlHelper.AppendAttribute(end_point, "y", lines[i]["Min_y"].ToString());
                    Helpers.XmlHelper.AppendAttribute(end_point, "z", z.ToString());

                    string mstn_return = App.SendMessage("EmbankmentCMD:CalculateControlLineGroundEXPoint:" + xmldoc_calc.OuterXml.ToString());

                    XmlDocument xmldoc_return = new XmlDocument();
                    xmldoc_return.LoadXml(mstn_return);
                    XmlNode pt_node = xmldoc_return.SelectSingleNode("/Point");


                    // An empty error attribute means the reply point is a usable crossing;
                    // otherwise the next line that contains x is tried.
                    string errmsg = Helpers.XmlHelper.GetAttributeValue(pt_node, "error");
                    if (errmsg.Length == 0)
                    {
                        string x_str = Helpers.XmlHelper.GetAttributeValue(pt_node, "x");
                        string y_str = Helpers.XmlHelper.GetAttributeValue(pt_node, "y");
                        string z_str = Helpers.XmlHelper.GetAttributeValue(pt_node, "z");
                        x = Convert.ToDouble(x_str);
                        y = Convert.ToDouble(y_str);
                        z = Convert.ToDouble(z_str);
                        return;

                    }
            }
        }

        /// <summary>
        /// Finds break points on retaining walls (RetainingWall_PX) and fills only an end whose
        /// index is still negative. The reference edge is the Min_x of the left roadway line for
        /// "Undivided" and "Left Roadway", and of the right roadway line otherwise. The start is
        /// the last point of the first wall, in Min_x order, that lies wholly left of that edge;
        /// the end is the first point of the first wall that starts at or right of it. Both ends
        /// found here are marked vertical.
        /// </summary>
        void FindWallPoints(ref bool start_vertical, ref string start_point_line_id, ref int start_point_index, ref bool end_vertical, ref string end_point_line_id, ref int end_point_index, string xscell_id, string limit_type)
        {
            double left_edge_x = 0.0;
            double lt_min_x = 0.0;
            double lt_max_x = 0.0;
            double rt_min_x = 0.0;
            double rt_max_x = 0.0;

            DataView view_wall = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_wall.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'RetainingWall_PX'";
            view_wall.Sort = "Min_x";

            DataView view_lt_rdwy = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            // The roadway views take row 0 without a Sort. "Universal Surface Proposed" is
            // accepted by both filters, so with a single universal surface both sides read the
            // same bounds. The bounds stay 0.0 when no roadway line exists.
            view_lt_rdwy.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Ground_PX' AND (Designation = 'Rdwy Proposed' OR Designation = 'Lt Rdwy Proposed' OR Designation = 'Universal Surface Proposed')";
            if (view_lt_rdwy.Count > 0)
            {
                lt_min_x = Convert.ToDouble(view_lt_rdwy[0]["Min_x"].ToString());
                lt_max_x = Convert.ToDouble(view_lt_rdwy[0]["Max_x"].ToString());
            }

            view_lt_rdwy.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Ground_PX' AND (Designation = 'Rt Rdwy Proposed' OR Designation = 'Universal Surface Proposed')";
            if (view_lt_rdwy.Count > 0)
            {
                rt_min_x = Convert.ToDouble(view_lt_rdwy[0]["Min_x"].ToString());
                rt_max_x = Convert.ToDouble(view_lt_rdwy[0]["Max_x"].ToString());
            }

            if ((limit_type == "Undivided") || (limit_type == "Left Roadway"))
            {
                left_edge_x = lt_min_x;
            }
            else
            {
                left_edge_x = rt_min_x;
            }

            DataView lp = new DataView(App.XsDataSet.Tables["LinePoints"]);

            for (int ind2 = 0; ind2 < view_wall.Count; ind2++)
            {
                if (start_point_index < 0)
                {
                    // For types other than "Undivided" and "Left Roadway", the wall must also end
                    // at or right of the left roadway's Max_x, which places it in x between the
                    // two roadway lines.
                    if (Convert.ToDouble(view_wall[ind2]["Max_x"].ToString()) <= left_edge_x)
                    {
                        if ((limit_type == "Undivided") || (limit_type == "Left Roadway"))
                        {
                            start_point_line_id = view_wall[ind2]["ID"].ToString();
                        }
                        else
                        {
                            if (Convert.ToDouble(view_wall[ind2]["Max_x"].ToString()) >= lt_max_x)
                            {
                                start_point_line_id = view_wall[ind2]["ID"].ToString();
                            }
                        }
                    }

                    if (start_point_line_id.Length > 0)
                    {
                        lp.RowFilter = "Line_ID = " + start_point_line_id;
                        lp.Sort = "PointSeq";
                        // Only a wall with points sets the index, so a wall without points does
                        // not stop the search; the start uses the wall's last point in PointSeq
                        // order.
                        if (lp.Count > 0)
                        {
                            start_point_index = lp.Count - 1;
                            start_vertical = true;
                        }
                    }
                }

                if (end_point_index < 0)
                {
                    // For types other than "Undivided" and "Right Roadway", the end wall must also
                    // start no further right than the right roadway's Min_x.
                    if (Convert.ToDouble(view_wall[ind2]["Min_x"].ToString()) >= left_edge_x)
                    {
                        if ((limit_type == "Undivided") || (limit_type == "Right Roadway"))
                        {
                            end_point_line_id = view_wall[ind2]["ID"].ToString();
                        }
                        else
                        {
                            if (Convert.ToDouble(view_wall[ind2]["Min_x"].ToString()) <= rt_min_x)
                            {
                                end_point_line_id = view_wall[ind2]["ID"].ToString();
                            }
                        }
                    }

                    if (end_point_line_id.Length > 0)
                    {
                        lp.RowFilter = "Line_ID = " + end_point_line_id;
                        lp.Sort = "PointSeq";
                        if (lp.Count > 0)
                        {
                            end_point_index = 0;
                            end_vertical = true;
                        }
                    }
                }

            }

        }

        /// <summary>
        /// Finds break points on curb-and-gutter lines (CurbGtr_PX) inside the proposed roadway
        /// line named by px_rdwy_designation, or the universal surface. It returns without changes
        /// when that roadway line is missing. Curbs are walked in Min_x order until both ends are
        /// set, and an end already set on entry is left alone.
        /// </summary>
        void FindCnGPoints(ref string start_point_line_id, ref int start_point_index, ref string end_point_line_id, ref int end_point_index, string xscell_id, string px_rdwy_designation, string limit_type)
        {
            double min_x = 0.0;
            double max_x = 0.0;

            DataView view_curb = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_curb.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'CurbGtr_PX'";
            view_curb.Sort = "Min_x";

            DataView view_driveway = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_driveway.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Driveway_PX'";

            DataView view_px_rdwy = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_px_rdwy.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Ground_PX' AND (Designation = '" + px_rdwy_designation + "' OR Designation = 'Universal Surface Proposed')";
            // min_x and max_x start as the roadway's bounds and are narrowed as curbs are found:
            // min_x moves to the start curb's Max_x, so the end curb must start at or right of it,
            // and max_x moves to the end curb's Min_x.
            if (view_px_rdwy.Count > 0)
            {
                min_x = Convert.ToDouble(view_px_rdwy[0]["Min_x"].ToString());
                max_x = Convert.ToDouble(view_px_rdwy[0]["Max_x"].ToString());
            }

            if (view_px_rdwy.Count == 0)
            {
                return;
            }

            DataView lp = new DataView(App.XsDataSet.Tables["LinePoints"]);
            for (int ind2 = 0; ind2 < view_curb.Count; ind2++)
            {
                if ((start_point_index > -1) && (end_point_index > -1))
                {
                    break;
                }

                if (start_point_index < 0)
                {
                    // Start curb: the first curb whose right end (Max_x) lies within the current
                    // range.
                    if ((Convert.ToDouble(view_curb[ind2]["Max_x"].ToString()) >= min_x) && (Convert.ToDouble(view_curb[ind2]["Max_x"].ToString()) <= max_x))
                    {
                        start_point_line_id = view_curb[ind2]["ID"].ToString();
                        min_x = Convert.ToDouble(view_curb[ind2]["Max_x"].ToString());
                    }

                    if (start_point_line_id.Length > 0)
                    {
                        lp.RowFilter = "Line_ID = " + start_point_line_id;
                        lp.Sort = "PointSeq";

                        // Start index rule: a curb with 4 or more points uses its second-to-last
                        // point. A shorter curb uses its last point, or its second-to-last when
                        // its first point lies within App.LineGapTolerance of a driveway's Max_x;
                        // a one-point curb uses point 0. Example: a 3-point curb touching a
                        // driveway gives index 1, one not touching gives 2, and a 6-point curb
                        // gives 4.
                        start_point_index = 0;
                        if (lp.Count < 4)
                        {
                            bool showing_driveway = false;

                            for (int ind3 = 0; ind3 < view_driveway.Count; ind3++)
                            {
                                double x1 = Convert.ToDouble(lp[0]["x"].ToString());
                                double max_driveway_x = Convert.ToDouble(view_driveway[ind3]["Max_x"].ToString());
                                // The distance is the absolute difference in x only; y is not
                                // compared.
                                double diff_x = x1 - max_driveway_x;
                                if (diff_x < 0.0)
                                {
                                    diff_x *= -1.0;
                                }
                                if (diff_x <= App.LineGapTolerance)
                                {
                                    showing_driveway = true;
                                    break;
                                }
                            }

                            if (lp.Count > 1)
                            {
                                if (showing_driveway)
                                {
                                    start_point_index = lp.Count - 2;
                                }
                                else
                                {
                                    start_point_index = lp.Count - 1;
                                }
                            }

                        }
                        else
                        {
                            start_point_index = lp.Count - 2;
                        }

                    }
                }

                if (end_point_index < 0)
                {
                    // End curb: the first curb whose left end (Min_x) lies within the current,
                    // possibly narrowed, range.
                    if ((Convert.ToDouble(view_curb[ind2]["Min_x"].ToString()) >= min_x) && (Convert.ToDouble(view_curb[ind2]["Min_x"].ToString()) <= max_x))
                    {
                        end_point_line_id = view_curb[ind2]["ID"].ToString();
                        max_x = Convert.ToDouble(view_curb[ind2]["Min_x"].ToString());
                    }

                    if (end_point_line_id.Length > 0)
                    {
                        lp.RowFilter = "Line_ID = " + end_point_line_id;
                        lp.Sort = "PointSeq";

                        // The end index rule mirrors the start. A curb with 4 or more points gives
                        // index 1. A shorter curb gives 1 only when it has two or more points and
                        // its last point is within App.LineGapTolerance of a driveway's Min_x;
                        // otherwise it gives 0.
                        end_point_index = 0;
                        if (lp.Count < 4)
                        {
                            bool showing_driveway = false;

                            for (int ind3 = 0; ind3 < view_driveway.Count; ind3++)
                            {
                                double x1 = Convert.ToDouble(lp[lp.Count - 1]["x"].ToString());
                                double min_driveway_x = Convert.ToDouble(view_driveway[ind3]["Min_x"].ToString());
                                double diff_x = x1 - min_driveway_x;
                                if (diff_x < 0.0)
                                {
                                    diff_x *= -1.0;
                                }
                                if (diff_x <= App.LineGapTolerance)
                                {
                                    showing_driveway = true;
                                    break;
                                }
                            }

                            if (lp.Count > 1)
                            {
                                if (showing_driveway)
                                {
                                    end_point_index = 1;
                                }
                            }

                        }
                        else
                        {
                            end_point_index = 1;
                        }

                    }
                }

            }
        }

        /// <summary>
        /// Finds break points on barrier walls (BarrierWall_PX) whose ends fall inside the proposed
        /// roadway's x-range, filling only ends still negative. The range is the left roadway
        /// line's bounds for "Undivided" and "Left Roadway", and the right roadway line's
        /// otherwise. The start is vertical for types other than "Undivided" and "Left Roadway",
        /// and the end is vertical for types other than "Undivided" and "Right Roadway". An end
        /// that is not vertical is extended outward through connected shoulder or sidewalk lines by
        /// FindEndOfUnpavedShoulder.
        /// </summary>
        void FindBarrierPoints(ref bool start_vertical, ref string start_point_line_id, ref int start_point_index, ref bool end_vertical, ref string end_point_line_id, ref int end_point_index, string xscell_id, string limit_type)
        {
            double left_edge_x = 0.0;
            double right_edge_x = 0.0;
            double lt_min_x = 0.0;
            double lt_max_x = 0.0;
            double rt_min_x = 0.0;
            double rt_max_x = 0.0;

            DataView view_barrier = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_barrier.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'BarrierWall_PX'";
            view_barrier.Sort = "Min_x";

            DataView view_lt_rdwy = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_lt_rdwy.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Ground_PX' AND (Designation = 'Rdwy Proposed' OR Designation = 'Lt Rdwy Proposed' OR Designation = 'Universal Surface Proposed')";
            if (view_lt_rdwy.Count > 0)
            {
                lt_min_x = Convert.ToDouble(view_lt_rdwy[0]["Min_x"].ToString());
                lt_max_x = Convert.ToDouble(view_lt_rdwy[0]["Max_x"].ToString());
            }

            view_lt_rdwy.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Ground_PX' AND (Designation = 'Rt Rdwy Proposed' OR Designation = 'Universal Surface Proposed')";
            if (view_lt_rdwy.Count > 0)
            {
                rt_min_x = Convert.ToDouble(view_lt_rdwy[0]["Min_x"].ToString());
                rt_max_x = Convert.ToDouble(view_lt_rdwy[0]["Max_x"].ToString());
            }

            if ((limit_type == "Undivided") || (limit_type == "Left Roadway"))
            {
                left_edge_x = lt_min_x;
                right_edge_x = lt_max_x;
            }
            else
            {
                left_edge_x = rt_min_x;
                right_edge_x = rt_max_x;
            }

            DataView lp = new DataView(App.XsDataSet.Tables["LinePoints"]);

            for (int ind2 = 0; ind2 < view_barrier.Count; ind2++)
            {
                if ((start_point_index > -1) && (end_point_index > -1))
                {
                    break;
                }

                if (start_point_index < 0)
                {
                    // Start barrier: the first barrier by Min_x whose Max_x lies inside the range.
                    // The range's left edge then moves to that Max_x, so the end barrier must
                    // begin right of it.
                    if ((Convert.ToDouble(view_barrier[ind2]["Max_x"].ToString()) >= left_edge_x) && (Convert.ToDouble(view_barrier[ind2]["Max_x"].ToString()) <= right_edge_x))
                    {
                        if ((limit_type == "Undivided") || (limit_type == "Left Roadway"))
                        {
                            start_point_line_id = view_barrier[ind2]["ID"].ToString();
                        }
                        else
                        {
                            start_point_line_id = view_barrier[ind2]["ID"].ToString();
                            start_vertical = true;
                        }
                        left_edge_x = Convert.ToDouble(view_barrier[ind2]["Max_x"].ToString());
                    }

                    if (start_point_line_id.Length > 0)
                    {
                        lp.RowFilter = "Line_ID = " + start_point_line_id;
                        if (lp.Count > 0)
                        {
                            // Vertical start: the barrier's point with the largest x, lowest y on
                            // ties, is found by PointSeq, and its position in PointSeq order
                            // becomes the index, the order CalculateCriticalPoints indexes with.
                            // Example: PointSeq 1 to 4 at x 3, 5, 5, 4 and y 2, 9, 1, 6; the top
                            // row under "x DESC, y" is PointSeq 3, which sits at index 2.
                            if (start_vertical)
                            {
                                lp.Sort = "x DESC, y";
                                int ref_seq = Convert.ToInt32(lp[0]["PointSeq"].ToString());
                                lp.Sort = "PointSeq";
                                for (int ind = 0; ind < lp.Count; ind++)
                                {
                                    if (Convert.ToInt32(lp[ind]["PointSeq"].ToString()) == ref_seq)
                                    {
                                        start_point_index = ind;
                                    }
                                }

                                // Falls back to point 0 if no position matched.
                                if (start_point_index < 0)
                                {
                                    start_point_index = 0;
                                }

                            }
                            else
                            {
                                // Non-vertical start: from the barrier's leftmost point, lowest y
                                // on ties, FindEndOfUnpavedShoulder follows connected shoulder or
                                // sidewalk lines leftward; if one is found, start_point_line_id
                                // and the index now refer to that line instead.
                                lp.Sort = "x, y";
                                double start_x = Convert.ToDouble(lp[0]["x"].ToString());
                                double start_y = Convert.ToDouble(lp[0]["y"].ToString());
                                double start_z = Convert.ToDouble(lp[0]["z"].ToString());
                                FindEndOfUnpavedShoulder(ref start_point_line_id, ref start_point_index, xscell_id, start_x, start_y, start_z, -1);

                                // No connected shoulder: the barrier's own leftmost point is used.
                                // lp still has the "x, y" sort here, so lp[0] is the same point
                                // that was passed to the search.
                                if (start_point_index < 0)
                                {
                                    int ref_seq = Convert.ToInt32(lp[0]["PointSeq"].ToString());
                                    lp.Sort = "PointSeq";
                                    for (int ind = 0; ind < lp.Count; ind++)
                                    {
                                        if (Convert.ToInt32(lp[ind]["PointSeq"].ToString()) == ref_seq)
                                        {
                                            start_point_index = ind;
                                        }
                                    }

                                    if (start_point_index < 0)
                                    {
                                        start_point_index = 0;
                                    }
                                }
                            }
                        }

                    }

                }

                if (end_point_index < 0)
                {
                    // End barrier: the first barrier whose Min_x lies inside the range, whose left
                    // edge may have moved above.
                    if ((Convert.ToDouble(view_barrier[ind2]["Min_x"].ToString()) >= left_edge_x) && (Convert.ToDouble(view_barrier[ind2]["Min_x"].ToString()) <= right_edge_x))
                    {
                        if ((limit_type == "Undivided") || (limit_type == "Right Roadway"))
                        {
                            end_point_line_id = view_barrier[ind2]["ID"].ToString();
                        }
                        else
                        {
                            end_point_line_id = view_barrier[ind2]["ID"].ToString();
                            end_vertical = true;
                        }
                    }

                    if (end_point_line_id.Length > 0)
                    {
                        lp.RowFilter = "Line_ID = " + end_point_line_id;
                        if (lp.Count > 0)
                        {
                            // Vertical end: the barrier's point with the smallest x, lowest y on
                            // ties, converted to its position in PointSeq order.
                            if (end_vertical)
                            {
                                lp.Sort = "x, y";
                                int ref_seq = Convert.ToInt32(lp[0]["PointSeq"].ToString());
                                lp.Sort = "PointSeq";
                                for (int ind = 0; ind < lp.Count; ind++)
                                {
                                    if (Convert.ToInt32(lp[ind]["PointSeq"].ToString()) == ref_seq)
                                    {
                                        end_point_index = ind;
                                    }
                                }

                                if (end_point_index < 0)
                                {
                                    end_point_index = 0;
                                }

                            }
                            else
                            {
                                // Non-vertical end: under "x, y DESC" the last row is the point
                                // with the largest x and, among equal x, the smallest y; the
                                // search runs rightward from it.
                                lp.Sort = "x, y DESC";

                                int ref_row = 0;

                                if (lp.Count > 0)
                                {
                                    ref_row = lp.Count - 1;
                                }

                                double end_x = Convert.ToDouble(lp[ref_row]["x"].ToString());
                                double end_y = Convert.ToDouble(lp[ref_row]["y"].ToString());
                                double end_z = Convert.ToDouble(lp[ref_row]["z"].ToString());
                                FindEndOfUnpavedShoulder(ref end_point_line_id, ref end_point_index, xscell_id, end_x, end_y, end_z, 1);

                                // No connected shoulder: the barrier's own rightmost point is
                                // used, converted to its PointSeq position.
                                if (end_point_index < 0)
                                {
                                    end_point_index = ref_row;
                                    int ref_seq = Convert.ToInt32(lp[ref_row]["PointSeq"].ToString());
                                    lp.Sort = "PointSeq";
                                    for (int ind = 0; ind < lp.Count; ind++)
                                    {
                                        if (Convert.ToInt32(lp[ind]["PointSeq"].ToString()) == ref_seq)
                                        {
                                            end_point_index = ind;
                                        }
                                    }
                                    if (end_point_index < 0)
                                    {
                                        end_point_index = 0;
                                    }

                                }
                            }
                        }
                    }
                }

            }
        }

        /// <summary>
        /// Follows a chain of ShldrUnpaved_PX and Sidewalk_PX lines from (start_x, start_y) and
        /// reports the far end of the last line in the chain. With direction 0 or above it walks
        /// right: a line joins when its first point in PointSeq order lies within
        /// App.LineGapTolerance of the current point, and the walk continues from its last point.
        /// With a negative direction it walks left: lines join at their last point and continue
        /// from their first. point_index is left unchanged when no line joins, so callers pass -1
        /// and test for it afterwards.
        /// </summary>
        void FindEndOfUnpavedShoulder(ref string point_line_id, ref int point_index, string xscell_id, double start_x, double start_y, double start_z, int direction)
        {
            int csx_pt;
            int main_pt;

            DataView lines = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            lines.RowFilter = "XSCell_ID = " + xscell_id + " AND (Surface = 'ShldrUnpaved_PX' OR Surface = 'Sidewalk_PX')";
            lines.Sort = "Max_x";

            DataView lp = new DataView(App.XsDataSet.Tables["LinePoints"]);

            // Lines are tried in Max_x order and the first one that joins is followed; other lines
            // joining the same point are not explored.
            for (int ind = 0; ind < lines.Count; ind++)
            {
                lp.RowFilter = "Line_ID = " + lines[ind]["ID"].ToString();
                lp.Sort = "PointSeq";

                if (lp.Count > 0)
                {

                    csx_pt = 0;
                    if (lp.Count > 1)
                    {
                        main_pt = lp.Count - 1;
                    }
                    else
                    {
                        main_pt = 0;
                    }

                    if ((direction < 0) && (lp.Count > 1))
                    {
                        csx_pt = lp.Count - 1;
                        main_pt = 0;
                    }

                    double lp_x = Convert.ToDouble(lp[csx_pt]["x"].ToString());
                    double lp_y = Convert.ToDouble(lp[csx_pt]["y"].ToString());

                    double x_diff = start_x - lp_x;
                    double y_diff = start_y - lp_y;
                    // Distance is measured in x and y only; z is carried along but never compared.
                    // Example: tolerance 0.01, current point (10, 5) and a shoulder line running
                    // (10.005, 5) to (14, 4) while walking right; the distance 0.005 joins, so the
                    // search continues from (14, 4).
                    double pt_diff = Math.Sqrt(x_diff * x_diff + y_diff * y_diff);
                    if (pt_diff <= App.LineGapTolerance)
                    {
                        //We are going over the same space, go to next down the line
                        double next_x = Convert.ToDouble(lp[main_pt]["x"].ToString());
                        double next_y = Convert.ToDouble(lp[main_pt]["y"].ToString());
                        double next_z = Convert.ToDouble(lp[main_pt]["z"].ToString());

                        // A line of one point, or whose two ends lie within the gap tolerance, would
                        // join itself again from its far end without end, so it is skipped.
                        double nx_diff = next_x - lp_x;
                        double ny_diff = next_y - lp_y;
                        if (Math.Sqrt(nx_diff * nx_diff + ny_diff * ny_diff) <= App.LineGapTolerance)
                        {
                            continue;
                        }

                        // Depth first: if a line continues the chain from the far end, its result,
                        // set deeper in the recursion, wins and the loop stops.
                        FindEndOfUnpavedShoulder(ref point_line_id, ref point_index, xscell_id, next_x, next_y, next_z, direction);

                        if (point_index >= 0)
                        {
                            break;
                        }

                        // No further line: this line's far end, as a PointSeq position, is the
                        // answer. In the example, if nothing starts near (14, 4), the result is
                        // the shoulder line and its last index.
                        point_line_id = lines[ind]["ID"].ToString();
                        point_index = main_pt;

                        return;
                    }

                }

            }
        }

        /// <summary>
        /// Shoulder fallback: from the first and last points, in PointSeq order, of the proposed
        /// roadway line, follows connected unpaved shoulder or sidewalk lines leftward for the
        /// start and rightward for the end. Only ends still negative are searched, and each stays
        /// negative if no line joins it.
        /// </summary>
        void FindShoulderPoints(ref string start_point_line_id, ref int start_point_index, ref string end_point_line_id, ref int end_point_index, string xscell_id, string px_rdwy_designation)
        {

            DataView view_px_rdwy = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            // The view has no Sort, so with several matches row 0 is taken in the view's default
            // order.
            view_px_rdwy.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Ground_PX' AND (Designation = '" + px_rdwy_designation + "' OR Designation = 'Universal Surface Proposed')";
            if (view_px_rdwy.Count > 0)
            {
                DataView lp = new DataView(App.XsDataSet.Tables["LinePoints"]);
                lp.RowFilter = "Line_ID = " + view_px_rdwy[0]["ID"].ToString();
                lp.Sort = "PointSeq";
                if (lp.Count > 0)
                {
                    double start_x;
                    double start_y;
                    double start_z;
                    double end_x;
                    double end_y;
                    double end_z;

                    if (start_point_index < 0)
                    {
                        start_x = Convert.ToDouble(lp[0]["x"].ToString());
                        start_y = Convert.ToDouble(lp[0]["y"].ToString());
                        start_z = Convert.ToDouble(lp[0]["z"].ToString());
                        FindEndOfUnpavedShoulder(ref start_point_line_id, ref start_point_index, xscell_id, start_x, start_y, start_z, -1);
                    }

                    if (end_point_index < 0)
                    {
                        end_x = Convert.ToDouble(lp[lp.Count - 1]["x"].ToString());
                        end_y = Convert.ToDouble(lp[lp.Count - 1]["y"].ToString());
                        end_z = Convert.ToDouble(lp[lp.Count - 1]["z"].ToString());
                        FindEndOfUnpavedShoulder(ref end_point_line_id, ref end_point_index, xscell_id, end_x, end_y, end_z, 1);
                    }

                }

            }
        }

        /// <summary>
        /// Last resort: fills any end still negative from the proposed roadway line itself,
        /// stopping at the vertical lines labelled lt_vert_designation and rt_vert_designation when
        /// they exist. Ends already set before the call count as defined and are left untouched.
        /// The start becomes the last roadway point whose x is below the left vertical line's
        /// Min_x, or point 0 when there is no such line. The end becomes the first point whose x
        /// exceeds the right vertical line's Min_x, or the last point when there is none.
        /// </summary>
        void FindLastResortBreakPoints(ref string start_point_line_id, ref int start_point_index, ref string end_point_line_id, ref int end_point_index, string xscell_id, string px_rdwy_designation, string rt_vert_designation, string lt_vert_designation)
        {
            bool start_defined = false;
            bool end_defined = false;

            DataView view_barrier = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            // The view names aside, these look up the cell's right and left vertical lines by
            // exact Designation, as written by LabelEmbankmentSurfaceLines; only row 0 of each is
            // used.
            view_barrier.RowFilter = "XSCell_ID = " + xscell_id + " AND Designation = '" + rt_vert_designation + "'";
            DataView view_retwall = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_retwall.RowFilter = "XSCell_ID = " + xscell_id + " AND Designation = '" + lt_vert_designation + "'";
            DataView view_px_rdwy = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_px_rdwy.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Ground_PX' AND (Designation = '" + px_rdwy_designation + "' OR Designation = 'Universal Surface Proposed')";
            if (view_px_rdwy.Count > 0)
            {
                DataView lp = new DataView(App.XsDataSet.Tables["LinePoints"]);
                lp.RowFilter = "Line_ID = " + view_px_rdwy[0]["ID"].ToString();
                lp.Sort = "PointSeq";

                if (start_point_index > -1)
                {
                    start_defined = true;
                }

                if (end_point_index > -1)
                {
                    end_defined = true;
                }

                // Defaults: an undefined end is placed on the roadway line at its first or last
                // point, so it stays set even if the scan below does not refine it.
                if (lp.Count > 0)
                {
                    if (start_point_index < 0)
                    {
                        start_point_line_id = view_px_rdwy[0]["ID"].ToString();
                        start_point_index = 0;
                    }

                    if (end_point_index < 0)
                    {
                        end_point_line_id = view_px_rdwy[0]["ID"].ToString();
                        end_point_index = lp.Count - 1;
                    }

                }


                // Scan in PointSeq order. Example: roadway points at x 0, 5, 10, 15, 20, left
                // vertical Min_x 7 and right vertical Min_x 12. The start index follows the points
                // while x < 7 and stops at 1; the end index follows every point until the first
                // with x > 12 and stops at 3; then the loop breaks.
                for (int ind = 0; ind < lp.Count; ind++)
                {
                    bool found = false;

                    if (!start_defined)
                    {
                        if (start_point_index < 0)
                        {
                            start_point_index = 0;
                        }

                        if (view_retwall.Count > 0)
                        {
                            if (Convert.ToDouble(lp[ind]["x"].ToString()) >= Convert.ToDouble(view_retwall[0]["Min_x"].ToString()))
                            {
                                found = true;
                                start_defined = true;
                            }
                        }
                        else
                        {
                            found = true;
                            start_defined = true;
                        }

                        if (!found)
                        {
                            start_point_index = ind;
                        }
                    }

                    if (!end_defined)
                    {
                        found = false;

                        if (view_barrier.Count > 0)
                        {
                            if (Convert.ToDouble(lp[ind]["x"].ToString()) > Convert.ToDouble(view_barrier[0]["Min_x"].ToString()))
                            {
                                found = true;
                            }
                        }

                        end_point_index = ind;

                        if (found)
                        {
                            end_defined = true;
                        }
                    }

                    if (start_defined)
                    {
                        if (end_defined)
                        {
                            break;
                        }
                    }

                }
            }
        }

        /// <summary>
        /// Asks App.SendMessage whether the segment (x, y, z) to (x2, y2, z2) meets the Ground_EX
        /// line already in xmldoc, and returns true when the reply's error attribute is empty.
        /// xmldoc is changed in place: every existing Control_Line element is removed and the
        /// segment is appended as the new one, so after the call the document holds this segment as
        /// its Control_Line.
        /// </summary>
        bool HasGroundLineIntersect(double x, double y, double z, double x2, double y2, double z2, XmlDocument xmldoc)
        {
            bool out_val = false;

            XmlNodeList nl;
            nl = xmldoc.SelectNodes("/ControlLineCalc/LineStringData[@type='Control_Line']");
            foreach (XmlNode n in nl)
            {
                n.ParentNode.RemoveChild(n);
            }

            XmlNode parent = xmldoc.SelectSingleNode("./ControlLineCalc");

            XmlNode ln = Helpers.XmlHelper.CreateChildNode(parent, "LineStringData");
            Helpers.XmlHelper.AppendAttribute(ln, "type", "Control_Line");
            XmlNode start_point = Helpers.XmlHelper.CreateChildNode(ln, "Point");
            Helpers.XmlHelper.AppendAttribute(start_point, "order", "1");
            Helpers.XmlHelper.AppendAttribute(start_point, "x", x.ToString());
            Helpers.XmlHelper.AppendAttribute(start_point, "y", y.ToString());
            Helpers.XmlHelper.AppendAttribute(start_point, "z", z.ToString());
            XmlNode end_point = Helpers.XmlHelper.CreateChildNode(ln, "Point");
            Helpers.XmlHelper.AppendAttribute(end_point, "order", "2");
            Helpers.XmlHelper.AppendAttribute(end_point, "x", x2.ToString());
            Helpers.XmlHelper.AppendAttribute(end_point, "y", y2.ToString());
            Helpers.XmlHelper.AppendAttribute(end_point, "z", z2.ToString());

            string mstn_return = App.SendMessage("EmbankmentCMD:CalculateControlLineGroundEXPoint:" + xmldoc.OuterXml.ToString());

            XmlDocument xmldoc_return = new XmlDocument();
            xmldoc_return.LoadXml(mstn_return);

            XmlNode pt_node = xmldoc_return.SelectSingleNode("/Point");

            string errmsg = Helpers.XmlHelper.GetAttributeValue(pt_node, "error");
            if (errmsg.Length < 1)
            {
                out_val = true;
            }

            return out_val;
        }

        /// <summary>
        /// Computes the proposed and existing critical points of one cell for one embankment
        /// section and writes them, with both control lines, into the matching
        /// EmbankmentDensityLogRuns row. It picks start and end break points, drops a sloped or
        /// vertical control line from each to the existing ground's lowest y, and intersects both
        /// with the existing ground line. It then takes the highest proposed point between the
        /// break points and an existing point between the two crossings. It returns without writing
        /// when the section, the labelled existing ground, a break point, the reference row or the
        /// density row is missing.
        /// </summary>
        internal void CalculateCriticalPoints(string xscell_id, string section_id)
        {
            Application.ReferenceElement prop_ref = new Application.ReferenceElement();
            Application.ReferenceElement ex_ref = new Application.ReferenceElement();

            // The designations are those written by LabelEmbankmentSurfaceLines; they stay empty
            // for other limit types, including the sidewalk types, whose path does not use them.
            string rt_rdwy_designation = "";
            string lt_rdwy_designation = "";
            string px_rdwy_designation = "";

            // cl_id and pt_index locate the start break point (line ID and position in PointSeq
            // order), and end_cl_id and prop_row the end one. -1 and an empty ID mean not found
            // yet, which the Find* helpers check before writing.
            string end_cl_id = "";
            int prop_row = -1;

            string cl_id = "";
            int pt_index = -1;

            bool start_vert = false;
            bool end_vert = false;

            DataView viewle = new DataView(App.XsDataSet.Tables["EmbankmentTypicalSectionData"]);
            viewle.RowFilter = "ID = " + section_id;

            if (viewle.Count < 1)
            {
                return;
            }

            string limit_type = viewle[0]["LimitType"].ToString();
            if (limit_type == "Undivided")
            {
                rt_rdwy_designation = "Rdwy Rt Vert";
                lt_rdwy_designation = "Rdwy Lt Vert";
                px_rdwy_designation = "Rdwy Proposed";
            }
            if (limit_type == "Right Roadway")
            {
                rt_rdwy_designation = "Rt Rdwy Rt Vert";
                lt_rdwy_designation = "Rt Rdwy Lt Vert";
                px_rdwy_designation = "Rt Rdwy Proposed";
            }
            if (limit_type == "Left Roadway")
            {
                rt_rdwy_designation = "Lt Rdwy Rt Vert";
                lt_rdwy_designation = "Lt Rdwy Lt Vert";
                px_rdwy_designation = "Lt Rdwy Proposed";
            }

            DataView view_rt_barrier = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_rt_barrier.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'BarrierWall_PX'";
            view_rt_barrier.Sort = "Min_x";

            DataView view_ret_wall = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_ret_wall.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'RetainingWall_PX'";
            view_ret_wall.Sort = "Min_x";

            DataView view_curb = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_curb.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'CurbGtr_PX'";
            view_curb.Sort = "Min_x";

            DataView view_rt_rdwy = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_rt_rdwy.RowFilter = "XSCell_ID = " + xscell_id + " AND Designation = '" + rt_rdwy_designation + "'";

            DataView view_lt_rdwy = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_lt_rdwy.RowFilter = "XSCell_ID = " + xscell_id + " AND Designation = '" + lt_rdwy_designation + "'";

            DataView view_unpaved = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_unpaved.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'ShldrUnpaved_PX'";

            DataView view_driveway = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_driveway.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Driveway_PX'";

            // Only the Ground_EX line labelled "Existing Ground" is used; without it nothing can
            // be intersected, so the method returns.
            DataView view_ex_ground = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            view_ex_ground.RowFilter = "XSCell_ID = " + xscell_id + " AND Surface = 'Ground_EX' AND Designation = 'Existing Ground'";
            view_ex_ground.Sort = "Min_x";
            if (view_ex_ground.Count < 1)
            {
                return;
            }

            DataView lp = new DataView(App.XsDataSet.Tables["LinePoints"]);

            bool sidewalk_cl;

            if (limit_type.EndsWith("Sidewalk"))
            {
                sidewalk_cl = true;

                // Argument order matters here: FindSideWalkPoints takes the start index, then the
                // end index, then the line ID, and its single line ID serves both ends, hence
                // end_cl_id = cl_id.
                FindSideWalkPoints(ref start_vert, ref end_vert, ref pt_index, ref prop_row, ref cl_id, xscell_id, limit_type);
                if (cl_id.Length > 0)
                {
                    end_cl_id = cl_id;
                }
                else
                {
                    return;
                }
                if (pt_index < 0)
                {
                    return;
                }

                if (prop_row < 0)
                {
                    return;
                }

            }
            else
            {
                // Roadway path: all locators start cleared, and each finder fills only what is
                // still negative, so the call order sets the priority: walls, then curbs, then
                // barriers, then shoulders, then the roadway line itself.
                sidewalk_cl = false;

                start_vert = false;
                end_vert = false;
                pt_index = -1;
                prop_row = -1;
                cl_id = "";
                end_cl_id = "";

                FindWallPoints(ref start_vert, ref cl_id, ref pt_index, ref end_vert, ref end_cl_id, ref prop_row, xscell_id, limit_type);
                FindCnGPoints(ref cl_id, ref pt_index, ref end_cl_id, ref prop_row, xscell_id, px_rdwy_designation, limit_type);
                FindBarrierPoints(ref start_vert, ref cl_id, ref pt_index, ref end_vert, ref end_cl_id, ref prop_row, xscell_id, limit_type);
                FindShoulderPoints(ref cl_id, ref pt_index, ref end_cl_id, ref prop_row, xscell_id, px_rdwy_designation);
                FindLastResortBreakPoints(ref cl_id, ref pt_index, ref end_cl_id, ref prop_row, xscell_id, px_rdwy_designation, rt_rdwy_designation, lt_rdwy_designation);

                // Even the last-resort finder leaves an index negative when the proposed roadway
                // line is missing or has no points.
                if (pt_index < 0)
                {
                    return;
                }

                if (prop_row < 0)
                {
                    return;
                }
            }

            // Slope of the side control lines: Atan2(2, XsRatioValue) gives an angle whose tangent
            // is 2 / XsRatioValue for a positive ratio, so the horizontal run is delta_y * 2 /
            // XsRatioValue. Example: ratio 10 and a drop of 5 drawing units give a run of 1.0.
            double slope_ang = Math.Atan2(2.0, App.XsRatioValue / 1.0);

            if (slope_ang < 0.0)
            {
                slope_ang = slope_ang + (2.0 * Math.PI);
            }

            // pt_index is a position in PointSeq order, the order every finder used.
            lp.RowFilter = "Line_ID = " + cl_id;
            lp.Sort = "PointSeq";
            double peg_x = Convert.ToDouble(lp[pt_index]["x"].ToString());
            double peg_y = Convert.ToDouble(lp[pt_index]["y"].ToString());
            double peg_z = Convert.ToDouble(lp[pt_index]["z"].ToString());

            // Sidewalk case: the peg moves left by 1.0 when PLOT_UNITS is "ENGLISH" and by 0.3
            // otherwise. SidewalkOffsetPoints then moves it to where a vertical line at that x
            // meets a proposed surface. Example: a peg at x 50 in English units is projected from
            // x 49.
            if (sidewalk_cl)
            {
                string plot_units = App.SendMessage("GetConfigValue:PLOT_UNITS");
                plot_units = plot_units.Trim();
                plot_units = plot_units.ToUpper();
                double offset = 0.0;
                if (plot_units == "ENGLISH")
                {
                    offset = 1.0;
                }
                else
                {
                    offset = 0.3;
                }
                peg_x = peg_x - offset;
                SidewalkOffsetPoints(ref peg_x, ref peg_y, ref peg_z, xscell_id);
            }

            // Left control line: it runs from the peg down to the existing ground's lowest y (the
            // labelled line's Min_y) and is offset left by the slope run unless the start is
            // vertical. If that lowest y is not below the peg, the control line collapses to the
            // peg itself.
            double delta_y = peg_y - Convert.ToDouble(view_ex_ground[0]["Min_y"].ToString());
            double delta_x = delta_y * Math.Tan(slope_ang);

            double end_x;
            if (start_vert)
            {
                end_x = peg_x;
            }
            else
            {
                end_x = peg_x - delta_x;
            }
            prop_ref.point_defined = true;
            prop_ref.start_X = peg_x;
            prop_ref.start_Y = peg_y;
            prop_ref.start_Z = peg_z;
            double terminator_y = Convert.ToDouble(view_ex_ground[0]["Min_y"].ToString());
            if (terminator_y < peg_y)
            {
                prop_ref.end_X = end_x;
                prop_ref.end_Y = terminator_y;
                prop_ref.end_Z = peg_z;
            }
            else
            {
                prop_ref.end_X = peg_x;
                prop_ref.end_Y = peg_y;
                prop_ref.end_Z = peg_z;
            }

            // The request holds the whole existing ground line, points in PointSeq order, as
            // Ground_EX and the left control line as Control_Line. The same document is reused for
            // the right control line and for HasGroundLineIntersect, each time with its
            // Control_Line replaced.
            XmlDocument xmldoc_calc = null;
            xmldoc_calc = new XmlDocument();
            xmldoc_calc.LoadXml("<ControlLineCalc></ControlLineCalc>");
            XmlNode parent = xmldoc_calc.SelectSingleNode("./ControlLineCalc");
            XmlNode ln = Helpers.XmlHelper.CreateChildNode(parent, "LineStringData");
            Helpers.XmlHelper.AppendAttribute(ln, "type", "Ground_EX");
            DataView view_linepoints = new DataView(App.XsDataSet.Tables["LinePoints"]);
            view_linepoints.RowFilter = "Line_ID = " + view_ex_ground[0]["ID"].ToString();
            view_linepoints.Sort = "PointSeq";
            for (int ind2 = 1; ind2 < view_linepoints.Count + 1; ind2++)
            {
                XmlNode p = Helpers.XmlHelper.CreateChildNode(ln, "Point");
                Helpers.XmlHelper.AppendAttribute(p, "order", ind2.ToString());
                Helpers.XmlHelper.AppendAttribute(p, "x", view_linepoints[ind2 - 1]["x"].ToString());
                Helpers.XmlHelper.AppendAttribute(p, "y", view_linepoints[ind2 - 1]["y"].ToString());
                Helpers.XmlHelper.AppendAttribute(p, "z", view_linepoints[ind2 - 1]["z"].ToString());
            }

            XmlNode cl = Helpers.XmlHelper.CreateChildNode(parent, "LineStringData");
            Helpers.XmlHelper.AppendAttribute(cl, "type", "Control_Line");
            XmlNode start_point = Helpers.XmlHelper.CreateChildNode(cl, "Point");
            Helpers.XmlHelper.AppendAttribute(start_point, "order", "1");
            Helpers.XmlHelper.AppendAttribute(start_point, "x", prop_ref.start_X.ToString());
            Helpers.XmlHelper.AppendAttribute(start_point, "y", prop_ref.start_Y.ToString());
            Helpers.XmlHelper.AppendAttribute(start_point, "z", prop_ref.start_Z.ToString());
            XmlNode end_point = Helpers.XmlHelper.CreateChildNode(cl, "Point");
            Helpers.XmlHelper.AppendAttribute(end_point, "order", "2");
            Helpers.XmlHelper.AppendAttribute(end_point, "x", prop_ref.end_X.ToString());
            Helpers.XmlHelper.AppendAttribute(end_point, "y", prop_ref.end_Y.ToString());
            Helpers.XmlHelper.AppendAttribute(end_point, "z", prop_ref.end_Z.ToString());

            string mstn_return = App.SendMessage("EmbankmentCMD:CalculateControlLineGroundEXPoint:" + xmldoc_calc.OuterXml.ToString());

            string min_x = "";
            string min_y = "";
            string min_z = "";

            XmlDocument xmldoc_return = new XmlDocument();
            xmldoc_return.LoadXml(mstn_return);
            XmlNode pt_node = xmldoc_return.SelectSingleNode("/Point");

            string errmsg = Helpers.XmlHelper.GetAttributeValue(pt_node, "error");
            // If the sloped line finds no crossing, a second try uses a vertical line at the peg's
            // x spanning the existing ground from its Min_y to its Max_y. If that also fails, the
            // existing ground's first point is taken as the left crossing.
            if (errmsg.Length > 0)
            {
                string good_id = "/ControlLineCalc/LineStringData[@type='Control_Line']/Point[@order='1']";
                Helpers.XmlHelper.SetAttributeValue(xmldoc_calc, good_id, "x", prop_ref.start_X.ToString());
                Helpers.XmlHelper.SetAttributeValue(xmldoc_calc, good_id, "y", view_ex_ground[0]["Min_y"].ToString());
                Helpers.XmlHelper.SetAttributeValue(xmldoc_calc, good_id, "z", prop_ref.start_Z.ToString());
                good_id = "/ControlLineCalc/LineStringData[@type='Control_Line']/Point[@order='2']";
                Helpers.XmlHelper.SetAttributeValue(xmldoc_calc, good_id, "x", prop_ref.start_X.ToString());
                Helpers.XmlHelper.SetAttributeValue(xmldoc_calc, good_id, "y", view_ex_ground[0]["Max_y"].ToString());
                Helpers.XmlHelper.SetAttributeValue(xmldoc_calc, good_id, "z", prop_ref.start_Z.ToString());

                mstn_return = App.SendMessage("EmbankmentCMD:CalculateControlLineGroundEXPoint:" + xmldoc_calc.OuterXml.ToString());

                xmldoc_return.LoadXml(mstn_return);
                pt_node = xmldoc_return.SelectSingleNode("/Point");

                errmsg = Helpers.XmlHelper.GetAttributeValue(pt_node, "error");
                if (errmsg.Length > 0)
                {
                    min_x = view_linepoints[0]["x"].ToString();
                    min_y = view_linepoints[0]["y"].ToString();
                    min_z = view_linepoints[0]["z"].ToString();
                }
                else
                {
                    min_x = Helpers.XmlHelper.GetAttributeValue(pt_node, "x");
                    min_y = Helpers.XmlHelper.GetAttributeValue(pt_node, "y");
                    min_z = Helpers.XmlHelper.GetAttributeValue(pt_node, "z");
                }
            }
            else
            {
                min_x = Helpers.XmlHelper.GetAttributeValue(pt_node, "x");
                min_y = Helpers.XmlHelper.GetAttributeValue(pt_node, "y");
                min_z = Helpers.XmlHelper.GetAttributeValue(pt_node, "z");
            }

            // The left Control_Line is removed so the right one can be appended into the same
            // document.
            XmlNodeList nl;
            nl = xmldoc_calc.SelectNodes("/ControlLineCalc/LineStringData[@type='Control_Line']");
            foreach (XmlNode n in nl)
            {
                n.ParentNode.RemoveChild(n);
            }

            // End peg, mirrored: the sidewalk offset goes to the right, the slope run is added
            // instead of subtracted, and end_vert is used instead of start_vert. terminator_y from
            // the left side is reused, as both lines drop to the same lowest existing-ground y.
            lp.RowFilter = "Line_ID = " + end_cl_id;
            lp.Sort = "PointSeq";
            double peg2_x = Convert.ToDouble(lp[prop_row]["x"].ToString());
            double peg2_y = Convert.ToDouble(lp[prop_row]["y"].ToString());
            double peg2_z = Convert.ToDouble(lp[prop_row]["z"].ToString());

            if (sidewalk_cl)
            {
                string plot_units = App.SendMessage("GetConfigValue:PLOT_UNITS");
                plot_units = plot_units.Trim();
                plot_units = plot_units.ToUpper();
                double offset = 0.0;
                if (plot_units == "ENGLISH")
                {
                    offset = 1.0;
                }
                else
                {
                    offset = 0.3;
                }
                peg2_x = peg2_x + offset;
                SidewalkOffsetPoints(ref peg2_x, ref peg2_y, ref peg2_z, xscell_id);
            }

            delta_y = peg2_y - Convert.ToDouble(view_ex_ground[0]["Min_y"].ToString());
            delta_x = delta_y * Math.Tan(slope_ang);
            if (end_vert)
            {
                end_x = peg2_x;
            }
            else
            {
                end_x = peg2_x + delta_x;
            }
            ex_ref.point_defined = true;
            ex_ref.start_X = peg2_x;
            ex_ref.start_Y = peg2_y;
            ex_ref.start_Z = peg2_z;
            if (terminator_y < peg2_y)
            {
                ex_ref.end_X = end_x;
                ex_ref.end_Y = terminator_y;
                ex_ref.end_Z = peg2_z;
            }
            else
            {
                ex_ref.end_X = peg2_x;
                ex_ref.end_Y = peg2_y;
                ex_ref.end_Z = peg2_z;
            }

            {
                XmlNode ln2 = Helpers.XmlHelper.CreateChildNode(parent, "LineStringData");
                Helpers.XmlHelper.AppendAttribute(ln2, "type", "Control_Line");
                XmlNode start_point2 = Helpers.XmlHelper.CreateChildNode(ln2, "Point");
                Helpers.XmlHelper.AppendAttribute(start_point2, "order", "1");
                Helpers.XmlHelper.AppendAttribute(start_point2, "x", ex_ref.start_X.ToString());
                Helpers.XmlHelper.AppendAttribute(start_point2, "y", ex_ref.start_Y.ToString());
                Helpers.XmlHelper.AppendAttribute(start_point2, "z", ex_ref.start_Z.ToString());
                XmlNode end_point2 = Helpers.XmlHelper.CreateChildNode(ln2, "Point");
                Helpers.XmlHelper.AppendAttribute(end_point2, "order", "2");
                Helpers.XmlHelper.AppendAttribute(end_point2, "x", ex_ref.end_X.ToString());
                Helpers.XmlHelper.AppendAttribute(end_point2, "y", ex_ref.end_Y.ToString());
                Helpers.XmlHelper.AppendAttribute(end_point2, "z", ex_ref.end_Z.ToString());

                mstn_return = App.SendMessage("EmbankmentCMD:CalculateControlLineGroundEXPoint:" + xmldoc_calc.OuterXml.ToString());
            }

            string max_x = "";
            string max_y = "";
            string max_z = "";

            xmldoc_return.LoadXml(mstn_return);
            pt_node = xmldoc_return.SelectSingleNode("/Point");

            errmsg = Helpers.XmlHelper.GetAttributeValue(pt_node, "error");
            // Same fallbacks as on the left side, except that the last resort is the existing
            // ground's last point.
            if (errmsg.Length > 0)
            {
                string good_id = "/ControlLineCalc/LineStringData[@type='Control_Line']/Point[@order='1']";
                Helpers.XmlHelper.SetAttributeValue(xmldoc_calc, good_id, "x", ex_ref.start_X.ToString());
                Helpers.XmlHelper.SetAttributeValue(xmldoc_calc, good_id, "y", view_ex_ground[0]["Min_y"].ToString());
                Helpers.XmlHelper.SetAttributeValue(xmldoc_calc, good_id, "z", ex_ref.start_Z.ToString());
                good_id = "/ControlLineCalc/LineStringData[@type='Control_Line']/Point[@order='2']";
                Helpers.XmlHelper.SetAttributeValue(xmldoc_calc, good_id, "x", ex_ref.start_X.ToString());
                Helpers.XmlHelper.SetAttributeValue(xmldoc_calc, good_id, "y", view_ex_ground[0]["Max_y"].ToString());
                Helpers.XmlHelper.SetAttributeValue(xmldoc_calc, good_id, "z", ex_ref.start_Z.ToString());

                mstn_return = App.SendMessage("EmbankmentCMD:CalculateControlLineGroundEXPoint:" + xmldoc_calc.OuterXml.ToString());

                xmldoc_return.LoadXml(mstn_return);
                pt_node = xmldoc_return.SelectSingleNode("/Point");

                errmsg = Helpers.XmlHelper.GetAttributeValue(pt_node, "error");
                if (errmsg.Length > 0)
                {
                    max_x = view_linepoints[view_linepoints.Count - 1]["x"].ToString();
                    max_y = view_linepoints[view_linepoints.Count - 1]["y"].ToString();
                    max_z = view_linepoints[view_linepoints.Count - 1]["z"].ToString();
                }
                else
                {
                    max_x = Helpers.XmlHelper.GetAttributeValue(pt_node, "x");
                    max_y = Helpers.XmlHelper.GetAttributeValue(pt_node, "y");
                    max_z = Helpers.XmlHelper.GetAttributeValue(pt_node, "z");
                }
            }
            else
            {
                max_x = Helpers.XmlHelper.GetAttributeValue(pt_node, "x");
                max_y = Helpers.XmlHelper.GetAttributeValue(pt_node, "y");
                max_z = Helpers.XmlHelper.GetAttributeValue(pt_node, "z");
            }

            // Existing-ground scan between the two crossings: xs tracks the highest and pseudo the
            // lowest point, both starting at the left crossing. Points left of the left crossing
            // are skipped; at the first point at or beyond the right crossing, the right crossing
            // itself is compared and the scan ends. Example: crossings at (40, 10) and (60, 12),
            // with ground points at (45, 15), (55, 8) and (70, 9); xs ends at (45, 15) and pseudo
            // at (55, 8).
            double start_x_val = Convert.ToDouble(min_x);
            double end_x_val = Convert.ToDouble(max_x);

            double end_y_val = Convert.ToDouble(max_y);
            double end_z_val = Convert.ToDouble(max_z);

            double pseudo_x = Convert.ToDouble(min_x);
            double pseudo_y = Convert.ToDouble(min_y);
            double pseudo_z = Convert.ToDouble(min_z);

            double xs_x = pseudo_x;
            double xs_y = pseudo_y;
            double xs_z = pseudo_z;

            for (int ind2 = 0; ind2 < view_linepoints.Count; ind2++)
            {
                double x_val = Convert.ToDouble(view_linepoints[ind2]["x"].ToString());
                double y_val = Convert.ToDouble(view_linepoints[ind2]["y"].ToString());
                double z_val = Convert.ToDouble(view_linepoints[ind2]["z"].ToString());

                if (x_val < start_x_val)
                {
                    continue;
                }

                if (x_val >= end_x_val)
                {
                    if (end_y_val > xs_y)
                    {
                        xs_x = end_x_val;
                        xs_y = end_y_val;
                        xs_z = end_z_val;
                    }

                    if (end_y_val < pseudo_y)
                    {
                        pseudo_x = end_x_val;
                        pseudo_y = end_y_val;
                        pseudo_z = end_z_val;
                    }
                    break;
                }

                if (y_val > xs_y)
                {
                    xs_x = x_val;
                    xs_y = y_val;
                    xs_z = z_val;
                }

                if (y_val < pseudo_y)
                {
                    pseudo_x = x_val;
                    pseudo_y = y_val;
                    pseudo_z = z_val;
                }
            }


            // Proposed point: it starts at the higher peg, then takes any higher point of the
            // proposed Ground_PX, CurbGtr_PX, ShldrUnpaved_PX or Sidewalk_PX lines strictly
            // between the two peg x values.
            double prop_x = peg_x;
            double prop_y = peg_y;
            double prop_z = peg_z;

            if (peg2_y > prop_y)
            {
                prop_x = peg2_x;
                prop_y = peg2_y;
                prop_z = peg2_z;
            }

            // good_link stays true only if no segment between consecutive proposed points within
            // the pegs meets the existing ground, as tested by HasGroundLineIntersect, and the
            // highest existing point is not below the proposed point. A segment whose second point
            // lies beyond the end peg is still tested, and once good_link is false no more
            // intersection requests are sent.
            bool good_link = true;
            start_x_val = peg_x;
            end_x_val = peg2_x;

            DataView viewle2 = new DataView(App.XsDataSet.Tables["SurfaceLines"]);
            viewle2.RowFilter = "XSCell_ID = " + xscell_id + " AND (Surface = 'Ground_PX' OR Surface = 'CurbGtr_PX' OR Surface = 'ShldrUnpaved_PX' OR Surface = 'Sidewalk_PX')";
            viewle2.Sort = "Min_x";

            {
                for (int ind = 0; ind < viewle2.Count; ind++)
                {
                    if (Convert.ToDouble(viewle2[ind]["Max_x"].ToString()) < start_x_val)
                    {
                        continue;
                    }

                    if (Convert.ToDouble(viewle2[ind]["Min_x"].ToString()) > end_x_val)
                    {
                        break;
                    }

                    lp.RowFilter = "Line_ID = " + viewle2[ind]["ID"].ToString();
                    lp.Sort = "PointSeq";

                    for (int ind2 = 0; ind2 < lp.Count; ind2++)
                    {
                        double x_val = Convert.ToDouble(lp[ind2]["x"].ToString());
                        double y_val = Convert.ToDouble(lp[ind2]["y"].ToString());
                        double z_val = Convert.ToDouble(lp[ind2]["z"].ToString());

                        if (x_val <= start_x_val)
                        {
                            continue;
                        }

                        if (x_val >= end_x_val)
                        {
                            break;
                        }

                        if (y_val > prop_y)
                        {
                            prop_x = x_val;
                            prop_y = y_val;
                            prop_z = z_val;
                        }

                        if (good_link)
                        {
                            if ((ind2 + 1) < lp.Count)
                            {
                                double x2 = Convert.ToDouble(lp[ind2 + 1]["x"].ToString());
                                double y2 = Convert.ToDouble(lp[ind2 + 1]["y"].ToString());
                                double z2 = Convert.ToDouble(lp[ind2 + 1]["z"].ToString());
                                if (HasGroundLineIntersect(x_val, y_val, z_val, x2, y2, z2, xmldoc_calc))
                                {
                                    good_link = false;
                                }
                            }
                        }

                    }
                }
            }

            if (good_link)
            {
                if (xs_y < prop_y)
                {
                    good_link = false;
                }
            }

            // Existing point: the highest existing ground point between the crossings when
            // good_link holds, otherwise the lowest one found in the scan.
            if (good_link)
            {
                pseudo_x = xs_x;
                pseudo_y = xs_y;
                pseudo_z = xs_z;
            }

            // Drawing y becomes elevation through the cell's elevation reference: ElevationValue
            // plus or minus |y - ElevationStart_y| / XsRatioValue, adding above the reference and
            // subtracting below it. Example: ElevationValue 100, start y 500 and XsRatioValue 10
            // give 103 for y 530 and 98 for y 480.
            DataView view_xs = new DataView(App.XsDataSet.Tables["ReferenceElements"]);
            view_xs.RowFilter = "XSCell_ID = " + xscell_id;

            if (view_xs.Count < 1)
            {
                return;
            }

            double elev_val = Convert.ToDouble(view_xs[0]["ElevationValue"].ToString());
            double elev_beg_y = Convert.ToDouble(view_xs[0]["ElevationStart_y"].ToString());
            double prop_val = Math.Abs(prop_y - elev_beg_y);
            prop_val = prop_val / App.XsRatioValue;

            if (prop_y >= elev_beg_y)
            {
                prop_val = elev_val + prop_val;
            }
            else
            {
                prop_val = elev_val - prop_val;
            }

            double exist_val = Math.Abs(pseudo_y - elev_beg_y);
            exist_val = exist_val / App.XsRatioValue;

            if (pseudo_y >= elev_beg_y)
            {
                exist_val = elev_val + exist_val;
            }
            else
            {
                exist_val = elev_val - exist_val;
            }


            // Writes into the row LabelEmbankmentSurfaceLines added for this cell and section; the
            // left control line goes to the LtControl columns and the right one to the RtControl
            // columns.
            DataView densityfacts = new DataView(App.XsDataSet.Tables["EmbankmentDensityLogRuns"]);
            densityfacts.RowFilter = "XSCell_ID = " + xscell_id + " AND EmbankmentSection_ID = " + section_id;
            if (densityfacts.Count < 1)
            {
                return;
            }

            densityfacts[0].BeginEdit();
            densityfacts[0]["Proposed"] = prop_val;
            densityfacts[0]["Proposed_x"] = prop_x;
            densityfacts[0]["Proposed_y"] = prop_y;
            densityfacts[0]["Proposed_z"] = prop_z;

            densityfacts[0]["Existing"] = exist_val;
            densityfacts[0]["Existing_x"] = pseudo_x;
            densityfacts[0]["Existing_y"] = pseudo_y;
            densityfacts[0]["Existing_z"] = pseudo_z;

            densityfacts[0]["LtControlStart_x"] = prop_ref.start_X;
            densityfacts[0]["LtControlStart_y"] = prop_ref.start_Y;
            densityfacts[0]["LtControlStart_z"] = prop_ref.start_Z;
            densityfacts[0]["LtControlEnd_x"] = prop_ref.end_X;
            densityfacts[0]["LtControlEnd_y"] = prop_ref.end_Y;
            densityfacts[0]["LtControlEnd_z"] = prop_ref.end_Z;

            densityfacts[0]["RtControlStart_x"] = ex_ref.start_X;
            densityfacts[0]["RtControlStart_y"] = ex_ref.start_Y;
            densityfacts[0]["RtControlStart_z"] = ex_ref.start_Z;
            densityfacts[0]["RtControlEnd_x"] = ex_ref.end_X;
            densityfacts[0]["RtControlEnd_y"] = ex_ref.end_Y;
            densityfacts[0]["RtControlEnd_z"] = ex_ref.end_Z;

            densityfacts[0].EndEdit();
        }

        /// <summary>
        /// Saves one typical section and returns its ID. A non-empty embankment_id that matches a
        /// row updates that row; an empty or unmatched ID adds a new row. Stations are stored as
        /// numeric values through ConvertStationTextToValue and regions as integers, so both must
        /// parse.
        /// </summary>
        internal int StoreEmbankmentTypicalSectionData(Application.EmbankmentData embankment_values, string embankment_id)
        {
            int new_id;
            DataView view = new DataView(App.XsDataSet.Tables["EmbankmentTypicalSectionData"]);
            DataRowView row = null;

            if (embankment_id.Length > 0)
            {
                view.RowFilter = "ID = '" + embankment_id + "'";
                if (view.Count > 0)
                {
                    row = view[0];
                }
                else
                {
                    row= view.AddNew();
                }
            }
            else
            {
                row = view.AddNew();
            }

            row["FinNo"] = embankment_values.fin_no;
            row["Location"] = embankment_values.location;
            row["Alignment"] = embankment_values.alignment;
            row["BeginRegion"] = Convert.ToInt32(embankment_values.begin_region);
            row["BeginStation"] = App.FormatMethods.ConvertStationTextToValue(embankment_values.begin_station);
            row["EndRegion"] = Convert.ToInt32(embankment_values.end_region);
            row["EndStation"] = App.FormatMethods.ConvertStationTextToValue(embankment_values.end_station);
            row["LimitType"] = embankment_values.limit_type;
            row["LimitDisplay"] = embankment_values.limit_display;
            row["Surface"] = embankment_values.surface;
            row["Base"] = embankment_values.road_base;
            row["Subgrade"] = embankment_values.subgrade;
            row["Undercut"] = embankment_values.undercut;
            row["Pad1"] = embankment_values.pad1;
            row["Pad1Name"] = embankment_values.pad1_name;
            row["Pad2"] = embankment_values.pad2;
            row["Pad2Name"] = embankment_values.pad2_name;
            row["Pad3"] = embankment_values.pad3;
            row["Pad3Name"] = embankment_values.pad3_name;
            row["Pad4"] = embankment_values.pad4;
            row["Pad4Name"] = embankment_values.pad4_name;
            // The ID is read before EndEdit; for a new row the table must already have set it when
            // the row was created.
            new_id = Convert.ToInt32(row["ID"].ToString());
            row.EndEdit();

            return new_id;
        }

        /// <summary>
        /// Copies one typical section row back into embankment_values, turning stored station
        /// values into text with ConvertStationValueToText. When no row has that ID,
        /// embankment_values keeps what was passed in.
        /// </summary>
        internal void RetrieveEmbankmentTypicalSectionData(ref Application.EmbankmentData embankment_values, string embankment_id)
        {
            DataView view = new DataView(App.XsDataSet.Tables["EmbankmentTypicalSectionData"]);
            view.RowFilter = "ID = '" + embankment_id + "'";

            if (view.Count > 0)
            {
                DataRowView row = null;
                row = view[0];
                embankment_values.fin_no = row["FinNo"].ToString();
                embankment_values.alignment = row["Alignment"].ToString();
                embankment_values.location = row["Location"].ToString();
                embankment_values.begin_region = row["BeginRegion"].ToString();
                embankment_values.begin_station = App.FormatMethods.ConvertStationValueToText(Convert.ToDouble(row["BeginStation"].ToString()));
                embankment_values.end_region = row["EndRegion"].ToString();
                embankment_values.end_station = App.FormatMethods.ConvertStationValueToText(Convert.ToDouble(row["EndStation"].ToString()));
                embankment_values.limit_type = row["LimitType"].ToString();
                embankment_values.limit_display = row["LimitDisplay"].ToString();
                embankment_values.surface = Convert.ToDouble(row["Surface"].ToString());
                embankment_values.road_base = Convert.ToDouble(row["Base"].ToString());
                embankment_values.subgrade = Convert.ToDouble(row["Subgrade"].ToString());
                embankment_values.undercut = Convert.ToDouble(row["Undercut"].ToString());
                embankment_values.pad1 = Convert.ToDouble(row["Pad1"].ToString());
                embankment_values.pad1_name = row["Pad1Name"].ToString();
                embankment_values.pad2 = Convert.ToDouble(row["Pad2"].ToString());
                embankment_values.pad2_name = row["Pad2Name"].ToString();
                embankment_values.pad3 = Convert.ToDouble(row["Pad3"].ToString());
                embankment_values.pad3_name = row["Pad3Name"].ToString();
                embankment_values.pad4 = Convert.ToDouble(row["Pad4"].ToString());
                embankment_values.pad4_name = row["Pad4Name"].ToString();
            }

        }

        /// <summary>
        /// Stores a chosen proposed point for a cell and section and returns its elevation as text,
        /// or "" when the density row is missing or the elevation reference has no baseline. The
        /// elevation uses the same formula as CalculateCriticalPoints, with baseline_value and
        /// start_Y in place of the reference row's columns.
        /// </summary>
        internal string SetProposedPoint(Application.PointD proposed, Application.ReferenceElement elevation, string xscell_id, string section_id)
        {

            DataView densityview = new DataView(App.XsDataSet.Tables["EmbankmentDensityLogRuns"]);
            densityview.RowFilter = "XSCell_ID = " + xscell_id + " AND EmbankmentSection_ID = " + section_id;
            if (densityview.Count < 1)
            {
                return "";
            }

            if (!elevation.baseline_defined)
            {
                return "";
            }

            // Example: baseline_value 100, start_Y 500, XsRatioValue 10 and y 470 give a distance
            // of 30, scaled to 3, and since y is below start_Y the result is 97.
            double prop_val = Math.Abs(proposed.y - elevation.start_Y);
            prop_val = prop_val / App.XsRatioValue;

            if (proposed.y >= elevation.start_Y)
            {
                prop_val = elevation.baseline_value + prop_val;
            }
            else
            {
                prop_val = elevation.baseline_value - prop_val;
            }

            densityview[0].BeginEdit();
            densityview[0]["Proposed"] = prop_val;
            densityview[0]["Proposed_x"] = proposed.x;
            densityview[0]["Proposed_y"] = proposed.y;
            densityview[0]["Proposed_z"] = proposed.z;
            densityview[0].EndEdit();

            return prop_val.ToString();
        }

        /// <summary>
        /// Existing-point counterpart of SetProposedPoint: the same checks and formula, written to
        /// the Existing columns.
        /// </summary>
        internal string SetExistingPoint(Application.PointD existing, Application.ReferenceElement elevation, string xscell_id, string section_id)
        {
            DataView densityview = new DataView(App.XsDataSet.Tables["EmbankmentDensityLogRuns"]);
            densityview.RowFilter = "XSCell_ID = " + xscell_id + " AND EmbankmentSection_ID = " + section_id;
            if (densityview.Count < 1)
            {
                return "";
            }

            if (!elevation.baseline_defined)
            {
                return "";
            }

            double exist_val = Math.Abs(existing.y - elevation.start_Y);
            exist_val = exist_val / App.XsRatioValue;

            if (existing.y >= elevation.start_Y)
            {
                exist_val = elevation.baseline_value + exist_val;
            }
            else
            {
                exist_val = elevation.baseline_value - exist_val;
            }

            densityview[0].BeginEdit();
            densityview[0]["Existing"] = exist_val;
            densityview[0]["Existing_x"] = existing.x;
            densityview[0]["Existing_y"] = existing.y;
            densityview[0]["Existing_z"] = existing.z;
            densityview[0].EndEdit();

            return exist_val.ToString();
        }

        /// <summary>
        /// Fills in the first and last region and station (as text) of the cells on an alignment,
        /// ordered by Region then Station. The begin values are set when at least one cell exists
        /// and the end values only when two or more do; otherwise the ref arguments keep the values
        /// passed in.
        /// </summary>
        internal void RetrieveStationRange(ref string begin_region, ref string begin_station, ref string end_region, ref string end_station, string alingment_name)
        {
            DataView view = new DataView(App.XsDataSet.Tables["XSCells"]);
            // Single quotes in the alignment name are doubled because the name sits inside a
            // quoted literal of the RowFilter expression.
            view.RowFilter = "Alignment = '" + alingment_name.Replace("'", "''") + "'";
            view.Sort = "Region, Station";

            if (view.Count > 0)
            {
                DataRowView row = null;
                row = view[0];
                begin_region = row["Region"].ToString();
                begin_station = App.FormatMethods.ConvertStationValueToText(Convert.ToDouble(row["Station"].ToString()));
            }

            if (view.Count > 1)
            {
                DataRowView row = null;
                row = view[view.Count - 1];
                end_region = row["Region"].ToString();
                end_station = App.FormatMethods.ConvertStationValueToText(Convert.ToDouble(row["Station"].ToString()));
            }
        }
    }
}
