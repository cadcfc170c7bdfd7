using System.Collections.Generic;
using System.Windows.Forms;
using System.Windows;
using System.Xml;

namespace TRNSport
{
    /// <summary>
    /// Base class for drawing tables automatically (AutoCAD and Bricscad)
    /// </summary>
    class TableDrawing
    {
        //table components
        private ToolStripProgressBar Progress = null;
        private ToolStripStatusLabel Progress_Label = null;
        protected LabelSheet SheetSettings = null;
        protected TableSettings TableSettings = null;
        
        //initializing
        public TableDrawing(TableSettings table_settings)
        {
            this.TableSettings = table_settings;
        }

        /// <summary>
        /// Draws tables using defined settings. If tables extend past a max height, creates a new sheet
        /// </summary>
        /// <param name="xml_doc"></param>
        /// <param name="progress"></param>
        /// <param name="progress_label"></param>
        /// <param name="sheet_settings"></param>
        /// <param name="county"></param>
        /// <param name="lead_pcn"></param>
        public void DrawTables(string xml_doc, ToolStripProgressBar progress,ToolStripStatusLabel progress_label,LabelSheet sheet_settings, string county, string lead_pcn)
        {
            Logging.NewMethod("TableDrawing.cs", "DrawTables");
            //get values for drawing table
            double table_height = this.TableSettings.table_height;
            double table_width = this.TableSettings.table_width;
            double x = this.TableSettings.start_x;
            double y = this.TableSettings.start_y;
            // The settings field named width_between feeds height_between here and height_between
            // feeds width_between on the next line; they are swapped, and every use below depends
            // on that swap.
            double height_between = this.TableSettings.width_between;
            double width_between= this.TableSettings.height_between;
            double sheet_x = this.TableSettings.sheet_offset_x;
            double sheet_y = this.TableSettings.sheet_offset_y;
            double vert_buffer = this.TableSettings.vertical_buffer;
            double horiz_buffer = this.TableSettings.horizontal_buffer;
            double gutter_width = this.TableSettings.table_gap_x;

            //small spacing for columns
            double spacing = table_width * 0.04;

            //create place to draw
            double x_draw = x;
            double y_draw = y;

            //set references
            Progress = progress;
            Progress_Label = progress_label;
            SheetSettings = sheet_settings;

            // SetLabel writes to Progress_Label, so this must run only after the reference is set
            // above.
            SetLabel("Removing previous table...");

            //remove the sheet if it exists
            RemoveSheet(SheetSettings.SheetTitle);

            //move drawing references for sheets
            GetTableStart(ref y_draw);
            y_draw -= width_between + table_height;


            //get all the Tables
            XmlDocument doc = new XmlDocument();
            doc.Load(xml_doc);

            SetLabel("Reading Tables from xml...");

            List<Table> tables = Table.CreateTablesFromXML(doc, this.TableSettings,county,lead_pcn);

            // Top of the current column of stacked tables; it moves down as tables are drawn and
            // resets on each new sheet.
            double y_draw_init = y_draw;
            int tables_done = 1;
            int accross_count = 0;
            int last_depth = 0;
            int sheet_count = 0;

            double last_width = 0;

            //process for each of the Tables (each project)
            foreach (Table t in tables)
            {
                int new_depth = 0;
                // Starts at -1, and the check below only forces a new sheet when this is 0.
                int newsheets = -1;

                SetLabel("Processing Table " + tables_done.ToString() + " of " + tables.Count.ToString());
                t.HorizontalTextBuffer = horiz_buffer;
                t.VerticalTextBuffer = vert_buffer;

                //assemble the tables
                List<Table._Table> internal_tables = t.SplitTable(table_width, table_height, this, out new_depth);

                SetLabel("Drawing Table " + tables_done.ToString() + " of " + tables.Count.ToString());

                int progress_max = 0;

                //get number of tables we will be drawing
                foreach (Table._Table internal_table in internal_tables)
                    progress_max += internal_table.Value.ColumnCount * internal_table.Value.RowCount;

                //setup progress
                Progress.Maximum = progress_max;

                // Orders pieces by row (Y) and then by column (X), so they are drawn top to bottom
                // and left to right.
                internal_tables.Sort(SortTables);

                //draw a column
                foreach (Table._Table internal_table in internal_tables)
                {
                    internal_table.Value.FormatHeader();

                    SheetSettings.Suffix = "";

                    int row_depth = DepthOfRow(internal_table.Y, internal_tables);

                    double tablewidth = internal_table.Value.GetWidth();

                    //check to see if we've extended past the sheet
                    if ((y_draw - y_draw_init + internal_table.Value.GetHeight() > table_height)                    
                         || newsheets == 0)
                    {
                        //if we've got more than one big table, set the suffixes
                        if (new_depth > 1)
                        {
                            double x_dist_drawn = x_draw + sheet_x;

                            //draw a sheet for each depth
                            foreach (Table._Table t2 in internal_tables)
                            {
                                DrawSheet(x_dist_drawn, y_draw + sheet_y);
                                SheetSettings.SetNewSheetNumber();

                                x_dist_drawn += t2.Value.GetWidth() + spacing;
                            }
                        }
                        else
                        {
                            //new sheet
                            DrawSheet(x_draw + sheet_x, y_draw + sheet_y);
                            SheetSettings.SetNewSheetNumber();

                            // Moves down one table height plus the gap so the next column starts
                            // on fresh space.
                            y_draw = y_draw - width_between - table_height;
                            y_draw_init = y_draw;
                        }
                    }

                    //new column for table
                    if (new_depth > 1)
                    {
                        accross_count++;

                        // Places this piece to the right of the width gathered so far, with the
                        // spacing between.
                        x_draw = x + last_width + spacing;

                        _Point3d location = new _Point3d(x_draw, y_draw_init, 0);

                        DrawTable(internal_table.Value, location);

                        // Running width so far: 1400 wide pieces with a spacing of 60 give 1400,
                        // then 2860, then 4320.
                        tablewidth += last_width + spacing;

                        if (newsheets == -1)
                            newsheets = newsheets--;
                    }
                    else
                    {
                        //just a normal, new table
                        x_draw = x + internal_table.X * (height_between + table_width);

                        _Point3d location = new _Point3d(x_draw, y_draw_init, 0);

                        DrawTable(internal_table.Value, location);
                        // Stacks the next table under this one, leaving gutter_width between them.
                        y_draw_init = y_draw_init - internal_table.Value.GetHeight() - gutter_width;
                        
                    }

                    last_depth = row_depth;
                    last_width = tablewidth;
                }

                //finish the project
                sheet_count += internal_tables.Count;
                tables_done++;                
                Progress.Value = 0;
            }

            //finish off the rest of the sheets
            DrawSheet(x_draw + sheet_x, y_draw + sheet_y);

            //finish up by drawing the last sheet
            Finish();

            Logging.Finished();
        }

        /// <summary>
        /// Gets the length of the longest column depth for a row in a table
        /// </summary>
        /// <param name="row"></param>
        /// <param name="tables"></param>
        /// <returns></returns>
        private int DepthOfRow(int row, List<Table._Table> tables)
        {
            Logging.NewMethod("TableDrawing.cs", "DepthOfRow");
            int max_depth = 0;

            foreach(Table._Table t in tables)
            {
                if (t.Y == row)
                    if (t.X > max_depth)
                        max_depth = t.X;
            }
            Logging.Finished();
            return max_depth + 1;
        }
        
        /// <summary>
        /// Function used for sorting two Tables
        /// </summary>
        /// <param name="t1"></param>
        /// <param name="t2"></param>
        /// <returns></returns>
        private static int SortTables(Table._Table t1, Table._Table t2)
        {
            Logging.NewMethod("TableDrawing.cs", "SortTables");
            if (t1.Y < t2.Y)
                return -1;
            else if (t1.Y > t2.Y)
                return 1;
            else if (t1.X < t2.X)
                return -1;
            else if (t1.X > t2.X)
                return 1;
            // Reached only when both pieces have the same X and Y; the earlier returns skip
            // Finished.
            Logging.Finished();
            return 0;
        }

        /// <summary>
        /// Increases progress bar by one
        /// </summary>
        private void IncreaseProgress()
        {
            Logging.NewMethod("TableDrawing.cs", "IncreaseProgress");
            if (Progress == null)
                return;

            // Wraps to 0 at the maximum instead of going past it, which would throw.
            if (Progress.Value != Progress.Maximum)
                Progress.Value++;
            else
                Progress.Value = 0;
            // Lets the form repaint during the long drawing loop on the UI thread.
            System.Windows.Forms.Application.DoEvents();
        Logging.Finished();
            return;
        }

        /// <summary>
        /// Function that takes a string text and places it onto the form.
        /// </summary>
        /// <param name="text"></param>
        private void SetLabel(string text)
        {
            Logging.NewMethod("TableDrawing.cs", "SetLabel");
            // Progress_Label must be set before this runs, or it throws.
            Progress_Label.Text = text;
            System.Windows.Forms.Application.DoEvents();
            Logging.Finished();
        }

        /// <summary>
        /// Draws a single table with Cells
        /// </summary>
        /// <param name="table">Table object to draw</param>
        /// <param name="location">where to begin the table</param>
        public void DrawTable(Table table, _Point3d location)
        {
            Logging.NewMethod("TableDrawing.cs", "DrawTable");
            //x, and y current location
            double x = location.X;
            double y = location.Y;

            //for each row
            for (int row = 1; row <= table.RowCount;row++)
            {
                Cell c = null;

                //for each cell in the row
                for (int i = 1; i <= table.ColumnCount; i++)
                {
                    IncreaseProgress();
                   
                    // Empty grid spots are skipped, and x does not move forward for them.
                    if (table.GetCell(i,row) == null)
                        continue;

                    c = table.GetCell(i,row);
                    DrawText(c, c.text_align, x, y);
                    DrawLines(c, x, y);
                    x += c.Width;
                }

                x = location.X;

                //control statement related to if a cell was even even found in the row
                if (c != null)
                {
                    y = y - c.Height;
                }
                System.Windows.Forms.Application.DoEvents();
            }
            Logging.Finished();
        }

        /// <summary>
        /// Function used to get the number of rows in a set of tables
        /// </summary>
        /// <param name="tables"></param>
        /// <returns></returns>
        private int GetRowCount(List<Table._Table> tables)
        {
            Logging.NewMethod("TableDrawing.cs", "GetRowCount");
            List<int> row_list = new List<int>();

            foreach(Table._Table table in tables)
            {
                bool add_row = false;

                foreach(int row in row_list)
                    if (table.Y == row)
                        add_row = true;


                if(!add_row)
                  row_list.Add(table.Y);
            }
            Logging.Finished();
            return row_list.Count;
        }

        #region Autocad-specific Functions
        /// <summary>
        /// Autocad uses this funciton to turn the string into mtext
        /// </summary>
        /// <param name="text">String that represents text to draw.</param>
        /// <returns>Double representing the width of a string CAD object</returns>
        internal virtual double GetCADWidth(string text)
        {
            // Base class returns 0; subclasses that measure CAD text override this.
            return 0;
        }

        /// <summary>
        /// Autocad uses this funciton to turn the string into mtext
        /// </summary>
        /// <param name="text">String that represents text to draw.</param>
        /// <returns>Double representing the height of a string CAD object</returns>
        internal virtual double GetCADHeight(string text)
        {
            return 0;
        }
        #endregion

        #region Virtual Methods
        protected virtual void DrawText(Cell cell, double x_pos, double y_pos)
        {

        }

        protected virtual void DrawText(Cell cell, TextAlignment align, double x_pos, double y_pos)
        {

        }

        protected virtual void DrawLines(Cell cell, double x_pos, double y_pos)
        {

        }

        /// <summary>
        /// Draws a sheet at a given x, y location, centered on the table
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        internal virtual void DrawSheet(double x, double y)
        {

        }

        /// <summary>
        /// Performs procedures completing the drawing (e.g. making a border)
        /// </summary>
        protected virtual void Finish()
        {

        }

        /// <summary>
        /// Removes a sheet using matches for name
        /// </summary>
        /// <param name="assemblyName"></param>
        protected virtual void RemoveSheet(string assemblyName)
        {
        }

        /// <summary>
        /// Gets the start of the table
        /// </summary>
        /// <param name="tableStart"></param>
        protected virtual void GetTableStart(ref double tableStart)
        {

        }   
        #endregion
    }
}
