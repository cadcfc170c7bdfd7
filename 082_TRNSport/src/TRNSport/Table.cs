/*
 * Builds quantity tables from an XML quantity report, then sizes them and splits them into pages
 * for drawing. CreateTablesFromXML groups report nodes by section and builds one Table per
 * section. Each table gets a header band in rows 1–5, a column-header row and one data row per
 * line-item group, and every cell is also kept in a flat list keyed by row and column. FormatTable
 * measures text through a TableDrawing to size and wrap cells, and SplitTable runs it before
 * cutting the table into width pages and then height pages. The static builders read the shared
 * Table_Settings field, so it must be set before any of them run.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsSystem;
using BRIVABEX.Helpers;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using TRNSport;

namespace TRNSport
{
    class Table
    {
        // This class stores a table object and its properties

        private const string IALT = "    ";

        /// <summary>
        /// Rows 1 through header_rows hold the report header band; SplitRows treats this range
        /// specially when cutting pages. The field is public and mutable, so columns_row is
        /// recomputed from it on each CreateTablesFromXML call.
        /// </summary>
        public static int header_rows = 5;
        /// <summary>
        /// Row index of the column-header row. With header_rows at 5 this is 6, so data rows start
        /// at 7.
        /// </summary>
        public static int columns_row = header_rows + 1;

        /// <summary>
        /// Flat list of every placed cell with its row and column. GetCell, the width and height
        /// sums, formatting and page splitting all read positions from this list, not from rows or
        /// columns.
        /// </summary>
        List<CCell> Cells = null;

        List<Column> columns = null; // columns store header cells for the entire column
        List<Row> rows = null; // rows stores the cells stored in each row

        /// <summary>
        /// Both values are the highest index ever passed to SetCell, not a count of distinct cells.
        /// RemoveCell never lowers them, so loops from 1 to these bounds must skip null cells.
        /// </summary>
        int Col = 0; // stores the number of columns in the table
        int Row = 0; // stores the number of rows in the table
        double Vertical_Buffer = 0;
        double Horizontal_Buffer = 0;

        /// <summary>
        /// The setter applies the new value to every cell present at that moment, scaled by each
        /// cell's own vertical factor. Cells added later do not receive it, and a factor of 0 (as
        /// on the date cell) leaves a cell unbuffered.
        /// </summary>
        public double VerticalTextBuffer
        {
            get { return Vertical_Buffer; }
            set
            {
                foreach (CCell _cell in Cells)
                    _cell._cell.Vertical_Buffer = value * _cell._cell.Buffer_factor_vert;

                Vertical_Buffer = value;
            }
        }
        /// <summary>
        /// Same scheme as VerticalTextBuffer, using each cell's horizontal factor. For example, a
        /// value of 2 and a factor of 0.5 give that cell a horizontal buffer of 1.
        /// </summary>
        public double HorizontalTextBuffer
        {
            get { return Horizontal_Buffer; }
            set
            {
                foreach (CCell _cell in Cells)
                    _cell._cell.Horizontal_Buffer = value * _cell._cell.Buffer_factor_horiz;
                Horizontal_Buffer = value;
            }
        }

        public int ColumnCount { get { return Col; } }
        public int RowCount { get { return Row; } }

        /// <summary>
        /// Returns a new array on each call. Reordering it does not affect the table, but the Row
        /// objects inside it are the same objects the table holds.
        /// </summary>
        public Row[] Rows
        {
            get
            {
                return rows.ToArray();
            }
        }
        public Column[] Columns
        {
            get
            {
                return columns.ToArray();
            }
        }

        private static TableSettings Table_Settings = null;

        /// <summary>
        /// All three lists start empty, so RowCount and ColumnCount are 0 until the first SetCell.
        /// </summary>
        public Table()
        {
            Cells = new List<CCell>();
            rows = new List<Row>();
            columns = new List<Column>();
        }

        /// <summary>
        /// Note the argument order: row then column. GetCell and RemoveCell take column then row. A
        /// cell already at the same position is replaced in place without changing the bounds;
        /// otherwise the cell is appended and the column and row maxima grow as needed.
        /// </summary>
        public void SetCell(Cell _cell, int row, int col)
        {
            CCell cCell = new CCell(_cell, row, col);
            for (int i = 0; i < Cells.Count; i++)
            {
                CCell c = Cells[i];
                if (c.col == cCell.col && c.row == cCell.row)
                {
                    Cells[i] = cCell;
                    return;
                }
            }

            Cells.Add(cCell);
            if (cCell.col > Col)
                Col = cCell.col;
            if (cCell.row > Row)
                Row = cCell.row;
        }

        /// <summary>
        /// Linear search by position, so each lookup is proportional to the cell count. Returns
        /// null when nothing is placed at that position, which every caller checks.
        /// </summary>
        public Cell GetCell(int col, int row)
        {
            foreach (CCell _cell in Cells)
            {
                if (_cell.row == row && _cell.col == col)
                    return _cell._cell;
            }
            return null;
        }

        /// <summary>
        /// Rebuilds the list without every entry at that position. This replaces the Cells field
        /// with a new list instead of editing the old one, and ColumnCount and RowCount are left
        /// unchanged.
        /// </summary>
        public void RemoveCell(int col, int row)
        {

            List<CCell> new_Cells = new List<CCell>();
            foreach (CCell _cell in Cells)
            {
                if (_cell.row == row && _cell.col == col) { }
                else
                {
                    new_Cells.Add(_cell);
                }
            }
            Cells = new_Cells;
        }

        /// <summary>
        /// The header cell is placed at the column's own row and column. UpdateTable then fills the
        /// new column with a cell in every data row already added.
        /// </summary>
        public void AddColumn(Column col)
        {
            columns.Add(col);
            SetCell(col.header_cell, col.row, col.col);
            UpdateTable();
        }

        public bool ColumnExists(string column_name)
        {
            foreach (Column col in columns)
            {
                if (col.Name == column_name)
                return true;
            }
            return false;
        }

        /// <summary>
        /// Finds the cell by reference in any row's dictionary and reports the fixed flag of the
        /// column named by that entry's key. An entry whose key names no column is skipped, and the
        /// search continues. It returns false when the cell is in no row dictionary, as with the
        /// header band cells placed only through SetCell.
        /// </summary>
        public bool CellInFixedColumn(Cell cell, int row, int col)
        {
            foreach (Row _row in Rows)
            {
                foreach (KeyValuePair<string, Cell> _cell in _row.cells)
                {
                    if (_cell.Value == cell)
                        {
                            Column _col = GetColumn(_cell.Key);
                            if (_col!= null)
                               return _col.fixed_col;
                        }
                }
            }
            return false;
        }

        /// <summary>
        /// Compares by reference against each column's header cell, so an equal-looking Cell object
        /// that is not the header instance returns false.
        /// </summary>
        public bool CellIsColumnHeader(Cell cell)
        {
            foreach (Column _col in Columns)
            {
                if (_col.header_cell == cell)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Name match is exact and case-sensitive, and the first column added under a name wins if
        /// names repeat.
        /// </summary>
        public Column GetColumn(string column_name)
        {
            foreach (Column col in columns)
            {
                if (col.Name == column_name)
                    return col;
            }
            return null;
        }

        public Row GetRow(int row)
        {
            foreach(Row _row in rows)
            {
                if (_row.row == row)
                    return _row;
            }
            return null;
        }

        /// <summary>
        /// The table width is the widest row, where a row's width is the sum of its placed cells'
        /// widths. Missing cells count as zero.
        /// </summary>
        public double GetWidth()
        {
            double width = 0;
            for (int row = 1; row <= RowCount; row++)
            {
                double row_width = GetRowWidth(row);
                if (row_width > width)
                    width = row_width;
            }
            return width;
        }

        public double GetRowWidth(int row)
        {
            double width = 0;
            for (int col = 1; col <= ColumnCount; col++)
            {
                Cell cell = GetCell(col, row);
                if (cell == null)
                    continue;
                width += cell.Width;
            }
            return width;
        }

        /// <summary>
        /// The table height is the tallest column, summed the same way as GetWidth but down each
        /// column.
        /// </summary>
        public double GetHeight()
        {
            double height = 0;
            for (int col = 1; col <= ColumnCount; col++)
            {
                double col_height = GetColumnHeight(col);
                if (col_height > height)
                    height = col_height;
            }
            return height;
        }

        public double GetColumnHeight(int column)
        {
            double height = 0;
            for (int row = 1; row <= RowCount; row++)
            {
                Cell cell = GetCell(column, row);
                if (cell == null)
                    continue;
                height += cell.Height;
            }
            return height;
        }

        /// <summary>
        /// The row is appended, and UpdateTable then gives it a cell for every column.
        /// </summary>
        public void AddRow(Row row)
        {
            rows.Add(row);
            UpdateTable();
        }

        /// <summary>
        /// Runs after every AddColumn and AddRow and walks all rows, not just the new one. Rows
        /// flagged No_Columns (the header band and column-header rows) are left alone. For every
        /// other row, each column's cell from the row dictionary is placed at the row's index and
        /// the column's index. A column with no entry gets a new empty cell in both the row
        /// dictionary and the grid, so a column added late still gets a blank cell in earlier rows.
        /// </summary>
        private void UpdateTable()
        {
            for (int i = 0; i < rows.Count; i++)
            {
                Row row = rows[i];
                int row_index = row.row;
                if (row.No_Columns)
                {
                    continue;
                }
                foreach(Column col in columns)
                {
                    Cell cell = row.GetCell(col.Name);
                    int col_index = col.col;
                    if (cell != null)
                    {
                        SetCell(cell, row.row, col.col);
                    }
                    else
                    {
                        Cell new_cell = new Cell("", false, 0, 0);
                        row.SetCell(col.Name, new_cell);
                        SetCell(new_cell, row_index, col_index);
                    }
                }
            }
        }

        /// <summary>
        /// MemberwiseClone makes a shallow copy. The clone shares the rows and columns lists and
        /// every Cell object with this table. It starts with the same Cells list reference, but
        /// RemoveCell replaces that field on the clone, so removing cells from the clone does not
        /// shrink this table's list.
        /// </summary>
        public Table Clone()
        {
            Table myClone = new Table();
            myClone = (Table)this.MemberwiseClone();
            return myClone;
        }

        /// <summary>
        /// Builds a text grid with each cell's value padded or cut to 20 characters plus a space,
        /// and a CRLF after each row. The text is also written to a fixed file path before it is
        /// returned.
        /// </summary>
        public string PrintTable()
        {
            Table t = this;
            string ret_string = "";
            for (int row = 1; row <= t.RowCount; row++)
            {
                for (int col = 1; col <= t.ColumnCount; col++)
                {
                    Cell cell = t.GetCell(col, row);
                    if (cell == null)
                        continue;
                    ret_string += FormatString(cell.value, 20, " ") + " ";
                }
                ret_string += "\r\n";
            }

            WriteToFile(ret_string, "C:\\Table_Testing.txt");

            return ret_string;
        }

        private void WriteToFile(string value, string path)
        {
            File.WriteAllText(path, value);
        }

        /// <summary>
        /// Copies the first length characters of input and pads the rest with filler. For example,
        /// "ABC" with length 5 and filler " " gives "ABC  ". With filler "" there is no padding, so
        /// the call only truncates, as TruncateCells uses it.
        /// </summary>
        static string FormatString(string input, int length, string filler)
        {
            string ret_val = "";
            for (int i = 0; i < length; i++)
            {
                if (i < input.Length)
                    ret_val += input[i];
                else
                    ret_val += filler;
            }
            return ret_val;
        }

        /// <summary>
        /// Each distinct CSECNUM value in the reports becomes one table. Inside a table, project
        /// columns come first (from the header PCN list, starting at column 6), then any bridge
        /// columns found while reading rows, then the QTYSUM column last. Because QTYSUM is added
        /// after all rows, its column index lands after any bridge columns.
        /// </summary>
        public static List<Table> CreateTablesFromXML(XmlDocument xmldoc, TableSettings table_settings, string county, string lead_pcn)
        {
            Logging.NewMethod("TableConversion.cs", "CreateTablesFromXML");

            // Recomputed so that a change to the public header_rows takes effect on this run.
            columns_row = header_rows + 1;

            // Stored in a static field because the static helpers below read it instead of taking
            // it as a parameter.
            Table_Settings = table_settings;
            // Create the set of tables
            List<Table> table_set = new List<Table>();

            // for the table, we need a header piece.  The header is the sames for each table, we set up that first
            XmlNode header = xmldoc.SelectSingleNode("/ItemsQuantityDataSet/HeaderInfo");

            // The loop ends because GetMatchingSections always includes the first report, which
            // matches its own CSECNUM, and replaces the list with the reports left over.
            List<XmlNode> reports = GetReports(xmldoc);
            while (reports.Count != 0)
            {
                // Create the table object.  We get a node, and until the node is empty,
                // we get a section of reports
                List<XmlNode> section = GetMatchingSections(reports[0], ref reports);

                // create the table object
                Table current_table = new Table();
                table_set.Add(current_table);

                // Initialize the table
                InitializeTable(header, ref current_table, county, lead_pcn);
                // The first data row sits directly below the column-header row, which is row 7
                // with the defaults. Columns 1–5 are the fixed description columns.
                int row_position = columns_row + 1;
                int col_position = 6; // start at column 6 and work to the right


                // Get the project node from the xml.
                string projects_value = header.SelectSingleNode("./PCN").InnerText;
                // A comma-separated PCN value gives one column per project. For example, "A, B"
                // becomes the columns "A" and "B" after trimming.
                string[] projects = new string[] { projects_value };
                if (projects_value.Contains(','))
                {
                    projects = projects_value.Split(',');
                }
                foreach (string project in projects)
                {
                    string newproject = project.Trim();
                    Column _project_column = new Column(newproject, columns_row, col_position, false, new Cell(newproject, false, Table_Settings.qtypart, Table_Settings.header_height));
                    current_table.AddColumn(_project_column);
                    _project_column.Alignment = TextAlignment.Right;
                    // The header cell is also added to the column-header row's dictionary under an
                    // empty key. It is already placed in the grid by AddColumn through the
                    // column's row and column.
                    current_table.GetRow(columns_row).SetCell("", _project_column.header_cell);
                    col_position++;
                }




                // While there are reports, iterate through all same sections to create rows
                while (section.Count != 0)
                {
                    // Each group of nodes that share a line number (or item number) becomes one
                    // Row. Every node in the group adds its quantities to that same Row, so
                    // quantities for different projects or bridges end up side by side.
                    List<XmlNode> rows = GetMatchingRows(section[0], ref section);
                    Row r = new Row(row_position);
                    // iterate through each of these rows and add it
                    foreach (XmlNode node in rows)
                    {
                        CreateSectionTitle(ref current_table, node);
                        // col_position is passed by ref because AddRow can add a bridge column and
                        // move the next free column index one place to the right.
                        AddRow(node, ref r, ref current_table, ref col_position);
                    }
                    // The Row is added to the table only after the whole group is read. Until
                    // then, UpdateTable has not filled blank cells, so row.GetCell in AddRow sees
                    // only values set by earlier nodes in the same group.
                    current_table.AddRow(r);
                    row_position++;
                }

                Column _quantity_sum_column = new Column("QTYSUM", columns_row, col_position, false, new Cell("Quantity Total", false, Table_Settings.qtysum, Table_Settings.header_height));
                _quantity_sum_column.Alignment = TextAlignment.Right;
                current_table.AddColumn(_quantity_sum_column);
                current_table.GetRow(columns_row).SetCell("", _quantity_sum_column.header_cell);
            }

            Logging.Finished();
            return table_set;
        }

        /// <summary>
        /// A node that carries a QTYSUM value is a total line: it only sets the QTYSUM cell and
        /// returns. Other nodes fill the five descriptive cells and a quantity cell. The key of the
        /// quantity cell is the PCN, or the PCN plus "BR#  " plus the bridge id when a bridge id is
        /// present. For example, PCN "123" and BRDGID "7" give the key "123BR#  7". All values come
        /// upper-cased from GetNodeValue.
        /// </summary>
        private static void AddRow(XmlNode row_node, ref Row row, ref Table table, ref int col_pos)
        {
            Logging.NewMethod("TableConversion.cs", "AddRow");

            string qtysum = GetNodeValue(row_node, "QTYSUM");
            if (qtysum != "")
            {
                row.SetCell("QTYSUM", new Cell(qtysum, false, 0, 0));
                Logging.Finished();
                return;
            }

            string spectype = GetNodeValue(row_node, "SPECTYPE");
            row.SetCell("SPECTYPE", new Cell(spectype, false, 0, 0));

            string ialt = GetNodeValue(row_node, "IALT");
            row.SetCell("IALT", new Cell(ialt, false, 0, 0));

            string eiitem = GetNodeValue(row_node, "EIITEM");
            row.SetCell("EIITEM", new Cell(eiitem, false, 0, 0));

            string idescr = GetNodeValue(row_node, "IDESCR");
            row.SetCell("IDESCR", new Cell(idescr, false, 0, 0));

            string iunits = GetNodeValue(row_node, "IUNITS");
            row.SetCell("IUNITS", new Cell(iunits, false, 0, 0));

            string proj_num = GetNodeValue(row_node, "PCN");
            string bridge_num = GetNodeValue(row_node, "BRDGID");
            string column_value = proj_num;

            if (bridge_num.Trim() != "")
                column_value += "BR#  " + bridge_num;
            else
                column_value = column_value.Trim();

            // A new column is made only for bridge keys. Plain project columns must already exist
            // from the header PCN list; otherwise the quantity sits in the row dictionary under a
            // key that no column reads.
            if (!table.ColumnExists(column_value) && proj_num != "" && bridge_num != "")
            {
                Column _project_column = new Column(column_value, columns_row, col_pos, false, new Cell(column_value, false, Table_Settings.qtypart, Table_Settings.header_height));
                table.AddColumn(_project_column);
                _project_column.Alignment = TextAlignment.Right;
                table.GetRow(columns_row).SetCell("", _project_column.header_cell);
                col_pos = col_pos + 1;
            }

            string qtypart = GetNodeValue(row_node, "QTYPART");
            string qtynonpart = GetNodeValue(row_node, "QTYNONPART");

            // The " N" suffix marks a non-participating quantity, and the EndsWith("N") check
            // below relies on that mark.
            if (qtynonpart.Trim() != "")
                qtynonpart += " N";
            // Worked cases: both quantities on one node, 10 and 5, give "10\n5 N". If a first node
            // gives "5 N" and a later node gives a qtypart of 10, the value becomes "10\n5 N". If
            // the existing value is a plain "10" and a later qtynonpart of 5 arrives, it becomes
            // "10\n5 N".
            Cell current_col = row.GetCell(column_value);
            if (qtypart.Trim() != "" && qtynonpart.Trim() != "")
            {
                row.SetCell(column_value, new Cell(qtypart + "\n" + qtynonpart, false, 0, 0));
            }
            else if (current_col != null && current_col.value.Trim() != "")
            {
                if (current_col.value.EndsWith("N") && qtypart.Trim() != "")
                    current_col.value = qtypart + "\n" + current_col.value;
				else if (qtynonpart.Trim() != "")
					current_col.value = current_col.value = current_col.value + "\n" + qtynonpart;
            }
            else
            {
                string val = (qtypart.Trim() != ""? qtypart : qtynonpart);
                row.SetCell(column_value, new Cell(val.Trim(), false, 0, 0));
            }

            Logging.Finished();
        }


        /// <summary>
        /// CreateHeader must run first so that rows 3 and 4 already exist. Those rows are flagged
        /// No_Columns, so the UpdateTable calls that each AddColumn makes here leave them alone.
        /// Columns 1–5 are created fixed, so SplitColumns repeats them on every page.
        /// </summary>
        private static void InitializeTable(XmlNode header, ref Table table, string county, string lead_pcn)
        {
            Logging.NewMethod("TableConversion.cs", "InitializeTable");

            CreateHeader(header, ref table, county, lead_pcn);

            // Create Other columns Spec Type, Alt, Item Number, Item	Item Description, Unit
            Column _spec = new Column("SPECTYPE", columns_row, 1, true, new Cell("SPC", true, Table_Settings.spec_type, Table_Settings.header_height));
            Column _alt = new Column("IALT", columns_row, 2, true, new Cell("ALT", true, Table_Settings.ialt, Table_Settings.header_height));
            Column _item_number = new Column("EIITEM", columns_row, 3, true, new Cell("Item Number", true, Table_Settings.eiitem, Table_Settings.header_height));
            _item_number.Alignment = TextAlignment.Left;
            Column _item_description = new Column("IDESCR", columns_row, 4, true, new Cell("Item Description", true, Table_Settings.idescr, Table_Settings.header_height));
            _item_description.Alignment = TextAlignment.Left;
            Column _item = new Column("IUNITS", columns_row, 5, true, new Cell("UNIT", true, Table_Settings.iunits, Table_Settings.header_height));
            _item.Alignment = TextAlignment.Left;

            table.AddColumn(_spec);
            table.AddColumn(_alt);
            table.AddColumn(_item_number);
            table.AddColumn(_item_description);
            table.AddColumn(_item);

            // Add a header row.  This row contains the header cell for each column
            Row _header_row = new Row(columns_row);
            _header_row.No_Columns = true;
            _header_row.SetCell("", _spec.header_cell);
            _header_row.SetCell("", _alt.header_cell);
            _header_row.SetCell("", _item_number.header_cell);
            _header_row.SetCell("", _item_description.header_cell);
            _header_row.SetCell("", _item.header_cell);
            table.AddRow(_header_row);

            Logging.Finished();
        }

        /// <summary>
        /// Only CONTID is optional. If any other header child is missing, SelectSingleNode returns
        /// null and reading InnerText throws. The band is laid out as the date at row 1, the title
        /// at row 2, three cells in row 3 and two in row 4. Row 5 is left for the section title.
        /// </summary>
        private static void CreateHeader(XmlNode header, ref Table table, string cnty1, string lead_pcn)
        {
            Logging.NewMethod("TableConversion.cs", "CreateHeader");


            string contract_id = "";

            try
            {
                contract_id = header.SelectSingleNode("CONTID").InnerText;
            }
            catch { }
            string man_dist = header.SelectSingleNode("MANDIST").InnerText;
            string project_number = header.SelectSingleNode("PCN").InnerText;
            string psection = header.SelectSingleNode("PSECTION").InnerText;
            string report_title = header.SelectSingleNode("REPORTTITLE").InnerText;

            string sysdate = header.SelectSingleNode("SYSDATE").InnerText;

            string formattedDate = FormatDate(sysdate);

            // Run through and create the proper cells
            // 1st row


            // create header and title
            Cell date = new Cell(formattedDate, true, Table_Settings.date, 0);
            date.align = TextAlignment.RightBottom;
            date.text_align = TextAlignment.LeftBottom;

            // The date cell has no borders and its buffer factors are zero, so later buffer
            // settings add no padding to it.
            date.DrawLines.Bottom = false;
            date.DrawLines.Left = false;
            date.DrawLines.Right = false;
            date.DrawLines.Top = false;
            date.Buffer_factor_horiz = 0;
            date.Buffer_factor_vert = 0;
            table.SetCell(date, 1, 1);

            string project_or_ian = "";
            // The title names the proposal when a contract id is present and otherwise falls back
            // to the lead project number.
            if(contract_id.Trim() != "")
            {
                project_or_ian = "Proposal: " + contract_id.Trim();
            }
            else
            {
                project_or_ian = "Project: " + lead_pcn.Trim();
            }
            string title_text = "Example Highway Agency\n" + report_title + "\nFor " + project_or_ian;
            Cell title = new Cell(title_text, true, Table_Settings.title, 0);
            table.SetCell(title, 2, 1);
            title.text_align = TextAlignment.Middle;

            // Create lead project, man dist, and county/section cells
            Cell lead_project = new Cell("Lead Project : " + lead_pcn + "      ", true, Table_Settings.lead_project, 0);
            lead_project.align = TextAlignment.Left;
            table.SetCell(lead_project, 3, 1);
            Cell mandist = new Cell("District : " + man_dist, true, Table_Settings.man_dist, 0);
            table.SetCell(mandist, 3, 2);
            Cell county_section = new Cell("County/Section : " + psection.Trim() + "  ", true, Table_Settings.county_section, 0);
            county_section.align = TextAlignment.Right;
            table.SetCell(county_section, 3, 3);



            // Create a project number and county cells
            Cell projects = new Cell("Project(s) : " + project_number + "          ", true, Table_Settings.projects, 0);
            projects.align = TextAlignment.Left;
            table.SetCell(projects, 4, 1);
            Cell cnty = new Cell("County : " + cnty1.Trim() + "  ", true, Table_Settings.county, 0);
            cnty.align = TextAlignment.Left;
            table.SetCell(cnty, 4, 2);


            // Create rows to hold these cells


            Row row3 = new Row(3);
            row3.No_Columns = true;
            row3.SetCell("", lead_project);
            row3.SetCell("", mandist);
            row3.SetCell("", county_section);
            table.AddRow(row3);


            Row row4 = new Row(4);
            row4.No_Columns = true;
            row4.SetCell("", projects);
            row4.SetCell("", cnty);
            table.AddRow(row4);

            Logging.Finished();
        }

        /// <summary>
        /// Runs for every node but writes only once per table. When a cell already sits at column
        /// 1, row 5, the method returns at once, so the first node with a non-blank SECTITLE sets
        /// the title. Both children are optional, and a missing one reads as empty.
        /// </summary>
        private static void CreateSectionTitle(ref Table table, XmlNode node)
        {
            Logging.NewMethod("TableConversion.cs", "CreateSectionTitle");
            Cell y5_cell = table.GetCell(1, 5);
            if (y5_cell != null)
            {
                Logging.Finished();
                return;
            }

            string stitle = "";

            try
            {
                stitle = node.SelectSingleNode("SECTITLE").InnerText;
            }
            catch { }
            string secnum = "";


            try
            {
                secnum = node.SelectSingleNode("CSECNUM").InnerText.Trim();
            }
            catch { }

            if (stitle.Trim() != "")
            {
                Cell s_title_cell = new Cell(secnum + " " + stitle, true, Table_Settings.section_title, 0);
                table.SetCell(s_title_cell, 5, 1);
            }


            Logging.Finished();
        }

        /// <summary>
        /// Returns the child's text upper-cased, or an empty string when the child is missing
        /// because the null result throws and is caught.
        /// </summary>
        private static string GetNodeValue(XmlNode n, string child_name)
        {
            try
            {
                XmlNode node_child = n.SelectSingleNode(child_name);
                return node_child.InnerText.ToUpper();
            }
            catch
            {
                return "";
            }
        }

        /// <summary>
        /// Reads fixed character positions: year at 0–3, month at 5–6, day at 8–9, hour at 11–12,
        /// minute at 14–15 and seconds at 17–18. It rebuilds them as month/day/year
        /// hour:minute:seconds. The hour text is copied as it is, and the suffix is AM below 12 and
        /// PM otherwise. A string too short to parse, or a hour that is not a number, returns the
        /// trimmed input unchanged.
        /// </summary>
        private static string FormatDate(string date)
        {
            Logging.NewMethod("TableConversion.cs", "FormatDate");
            try
            {
                date = date.Trim();
                string year = date.Substring(0, 4);
                string month = date.Substring(5, 2);
                string day = date.Substring(8, 2);
                string _hour = date.Substring(11, 2);
                int _hour_num = Int32.Parse(_hour);
                string postfix = "";
                if (_hour_num < 12)
                    postfix = "AM";
                if (_hour_num >= 12)
                    postfix = "PM";

                string minute = date.Substring(14, 2);
                string seconds = date.Substring(17, 2);
                string date_format = month + "/" + day + "/" + year + " " + _hour + ":" + minute + ":" + seconds + " " + postfix;  // mm/dd/yyyy hh:mm:ss AM/PM
                Logging.Finished();
                return date_format;
            }
            catch
            {
                Logging.Finished();
                return date;
            }
        }

        /// <summary>
        /// Cuts every placed cell's value to at most six characters, using FormatString with an
        /// empty filler so nothing is padded.
        /// </summary>
        private static void TruncateCells(Table tbl)
        {
            for (int col = 1; col <= tbl.ColumnCount; col++)
            {
                for (int row = 1; row <= tbl.RowCount; row++)
                {
                    Cell cell = tbl.GetCell(col, row);
                    if (cell == null)
                        continue;
                    cell.value = FormatString(cell.value, 6, "");
                }
            }
        }

        /// <summary>
        /// Splits the list into the reports whose CSECNUM equals the given report's and all others,
        /// and hands the others back through the ref parameter. A report without a CSECNUM child
        /// throws.
        /// </summary>
        private static List<XmlNode> GetMatchingSections(XmlNode report, ref List<XmlNode> report_list)
        {
            Logging.NewMethod("TableConversion.cs", "GetMatchingSections");
            string CSECNUM = report.SelectSingleNode("CSECNUM").InnerText;
            List<XmlNode> matches = new List<XmlNode>();
            List<XmlNode> non_matches = new List<XmlNode>();
            foreach (XmlNode r in report_list)
            {
                string rep_csecnum = r.SelectSingleNode("CSECNUM").InnerText;
                if (CSECNUM == rep_csecnum)
                    matches.Add(r);
                else
                    non_matches.Add(r);
            }
            report_list = non_matches;
            Logging.Finished();
            return matches;
        }

        /// <summary>
        /// Within the section, two nodes belong to the same row when their IPLINENO values match.
        /// If either line number is blank, the EIITEM values are compared instead. Nodes from
        /// another section fall into neither list, so they are dropped from report_list. The given
        /// report always matches itself, so the caller's loop shrinks each pass.
        /// </summary>
        private static List<XmlNode> GetMatchingRows(XmlNode report, ref List<XmlNode> report_list)
        {
            Logging.NewMethod("TableConversion.cs", "GetMatchingRows");
            string CSECNUM = XmlHelper.GetInnerText(report, "./CSECNUM");
            string LINENO = XmlHelper.GetInnerText(report, "./IPLINENO");
            string EIITEM = XmlHelper.GetInnerText(report, "./EIITEM");
            List<XmlNode> matches = new List<XmlNode>();
            List<XmlNode> non_matches = new List<XmlNode>();
            foreach (XmlNode r in report_list)
            {
                string rep_csecnum = XmlHelper.GetInnerText(r, "./CSECNUM");
                if (CSECNUM != rep_csecnum)
                {
                    continue;
                }
                string rep_lineno = XmlHelper.GetInnerText(r, "./IPLINENO");
                string rep_eiitem = XmlHelper.GetInnerText(r, "./EIITEM");
                if (rep_lineno.Trim() == "" || LINENO.Trim() == "")
                {
                    if (EIITEM == rep_eiitem)
                        matches.Add(r);
                    else
                        non_matches.Add(r);
                }
                else
                {
                    if (LINENO == rep_lineno)
                    {
                        matches.Add(r);
                    }
                    else
                        non_matches.Add(r);
                }
            }
            report_list = non_matches;
            Logging.Finished();
            return matches;
        }

        /// <summary>
        /// ReportInfo nodes are used when any exist; otherwise the method falls back to
        /// ProposalSectionsItems nodes. The matches are copied into a List so the callers can
        /// partition and replace it.
        /// </summary>
        private static List<XmlNode> GetReports(XmlDocument xmldoc)
        {
            Logging.NewMethod("TableConversion.cs", "GetReports");
            XmlNodeList reports_list = xmldoc.SelectNodes("//ReportInfo");
            if (reports_list.Count == 0)
                reports_list = xmldoc.SelectNodes("//ProposalSectionsItems");
            List<XmlNode> list = new List<XmlNode>();
            foreach (XmlNode report in reports_list)
            {
                list.Add(report);
            }
            Logging.Finished();
            return list;
        }

        /// <summary>
        /// Widens the header band so that each of its rows spans the table. The target width is the
        /// sum of widths in the column-header row, counted from the first occupied column. For
        /// example, with a target of 100 and row 3 holding cells of 30, 20 and 25, the first gap at
        /// column 4 makes the column 3 cell 25 wider, so it becomes 45. A row with no gap, or with
        /// its gap in column 1, is left as it is.
        /// </summary>
        public void FormatHeader()
        {
            Logging.NewMethod("TableFormatting.cs", "FormatHeader");


            // Format the Header
            int row_pos = header_rows + 1;
            double total_width = 0;
            int title_row = 1;
            int title_col = 1;
            bool _out = false;
            // Finds the first occupied position scanning row by row; with the date at row 1 column
            // 1 this gives title_row 1 and so targets row row_pos.
            for (int h = 1; h <= this.RowCount; h++)
            {
                for (int c = 1; c <= ColumnCount; c++)
                {
                    Cell _cell = GetCell(c, h);
                    if (_cell != null)
                    {
                        title_row = h;
                        title_col = c;
                        _out = true;
                        break;
                    }
                }
                if (_out)
                    break;
            }

            for (int col = title_col; col <= ColumnCount; col++)
            {
                Cell cell = GetCell(col, row_pos + title_row - 1);
                if (cell == null)
                    continue;
                total_width += cell.Width;
            }

            for (int row = 1; row <= (row_pos - 1); row++)
            {
                double current_width = 0;

                for (int col = 1; col <= ColumnCount; col++)
                {
                    Cell cell = GetCell(col, row);

                    if (cell == null)
                    {
                        Cell last_cell = GetCell(col - 1, (row));
                        if (last_cell != null)
                            last_cell.Width += (total_width - current_width);
                        break;
                    }
                    else
                    {
                        current_width += cell.Width;
                    }
                }

            }
            Logging.Finished();
        }

        // This function will iterate through every value and modify cell widths so that those widths
        // are large enough to accomodate the text in the column.  We can call this function before drawing
        // a table so that the cells will be properly sized,
        private TableDrawing draw_mode;
        /// <summary>
        /// The order matters. FormatColumns sets column widths and alignment, FormatRows copies
        /// those widths onto row cells and wraps text that is too wide, FormatCells measures any
        /// cell still at zero size, and AddBuffer pads last. draw_mode is stored first because
        /// every helper measures through it. AddBuffer adds to the current size, so each further
        /// call pads the cells again.
        /// </summary>
        public void FormatTable(TableDrawing draw)
        {
            Logging.NewMethod("TableFormatting.cs", "FormatTable");

            draw_mode = draw;

            Table tbl = this;

            #region columns

            FormatColumns(tbl);
            #endregion

            #region rows
            FormatRows(tbl);
            #endregion

            #region cells
            FormatCells(tbl);
            #endregion

            AddBuffer(tbl);
            Logging.Finished();
        }

        /// <summary>
        /// Adds each cell's own buffers to its width and height; the buffers are set through the
        /// VerticalTextBuffer and HorizontalTextBuffer setters.
        /// </summary>
        private void AddBuffer(Table t)
        {
            Logging.NewMethod("TableFormatting.cs", "AddBuffer");


            for (int r = 1; r <= t.RowCount; r++)
            {
                for (int c = 1; c <= t.ColumnCount; c++)
                {
                    Cell cell = t.GetCell(c, r);
                    if (cell == null)
                        continue;
                    cell.Width = cell.Width + cell.Horizontal_Buffer;
                    cell.Height = cell.Height + cell.Vertical_Buffer;
                }
            }
            Logging.Finished();
        }

        /// <summary>
        /// Only sizes that are still zero are measured. A width set by the settings, a column or
        /// FormatRows is kept.
        /// </summary>
        private void FormatCells(Table t)
        {
            Logging.NewMethod("TableFormatting.cs", "FormatCells");

            for (int row = 1; row <= t.RowCount; row++)
            {
                for (int col = 1; col <= t.ColumnCount; col++)
                {
                    Cell cell = t.GetCell(col, row);
                    if (cell == null)
                        continue;


                    if (cell.Width == 0)
                    {
                        cell.Width = draw_mode.GetCADWidth(cell.value);

                    }

                    if (cell.Height == 0)
                    {
                        cell.Height = draw_mode.GetCADHeight(cell.value);
                    }
                }
            }
            Logging.Finished();
        }

        /// <summary>
        /// A cell whose dictionary key names a column takes that column's width. Any other cell
        /// keeps its own width, or is measured if the width is zero. Text wider than the width is
        /// wrapped and its height measured again, and the row's height becomes its tallest cell.
        /// </summary>
        private void FormatRows(Table t)
        {
            Logging.NewMethod("TableFormatting.cs", "FormatRows");
            foreach (Row _row in t.Rows)
            {
                double height = 0;
                foreach (KeyValuePair<string, Cell> cells in _row.cells)
                {
                    double cell_height = draw_mode.GetCADHeight(cells.Value.value);
                    double cell_width = draw_mode.GetCADWidth(cells.Value.value);
                    Column _column = t.GetColumn(cells.Key);
                    double column_width = 0;
                    if (_column != null)
                    {
                        cells.Value.Width = _column.Width;
                        column_width = _column.Width;
                    }
                    else
                    {
                        if (cells.Value.Width == 0)
                            cells.Value.Width = draw_mode.GetCADWidth(cells.Value.value);
                        column_width = cells.Value.Width;
                    }

                    if (cell_width > column_width)
                    {
                        cells.Value.value = BreakUpTextClean(cells.Value.value, column_width);
                        cell_height = draw_mode.GetCADHeight(cells.Value.value);
                    }
                    if (cell_height > height)
                        height = cell_height;
                }
                _row.Height = height;
            }
            Logging.Finished();
        }

        /// <summary>
        /// Builds the output one character at a time and puts a newline before any character that
        /// would push the measured width of the text so far past max_length. The break can fall
        /// mid-word.
        /// </summary>
        private string BreakUpText(string text, double max_length)
        {
            Logging.NewMethod("TableFormatting.cs", "BreakUpText");
            string ret_string = "";
            string t = text;
            for (int i = 0; i < t.Length; i++)
            {
                char c = t[i];
                double current_width = draw_mode.GetCADWidth(ret_string + c);
                if (current_width > max_length)
                {
                    ret_string += '\x0a';
                }
                ret_string += c;
            }
            Logging.Finished();
            return ret_string;
        }

        /// <summary>
        /// Prefers to break at the last separator seen (slash, comma, space, period or backslash)
        /// instead of mid-word. check_char and prev_check_char are indexes in the trimmed input,
        /// and offset counts the newlines already inserted, which turns such an index into an index
        /// in ret_string. A separator at index 0 reads the same as none found.
        /// </summary>
        private string BreakUpTextClean(string text, double max_length)
        {
            Logging.NewMethod("TableFormatting.cs", "BreakUpTextClean");
            text = text.Trim();
            string ret_string = "";
            string check_string = "/, .\\";
            int check_char = 0;
            int prev_check_char = 0;
            int offset = 0;
            // A newline is needed to be placed after the length of the text exceeds the given length of 
            // each cell.

            // Look for a special character.  If the loop finds one, record the position of the second-to
            // last special found.
            //
            for (int i = 0; i < text.Length; i++)  // go through every character 
            {
                char c = text[i];
                foreach (char check in check_string)  // for each of these, check to see if the character above is 
                    // one of these characters.
                {
                    if (c == check)
                    {
                        prev_check_char = check_char;
                        check_char = i;
                    }
                }

                double current_width = draw_mode.GetCADWidth(ret_string + c);
                // Determines if we need a newline in our final string by concatenating the 
                // current character to our return string and seeing if the length is longer than
                // our parameter.
                if (current_width > max_length)
                {
                    // The hard break is used when no separator has been seen since the last break,
                    // or when the separator is the character about to be appended or the last one
                    // in ret_string, since an insert there would leave nothing to move to the new
                    // line.
                    if (check_char == 0 || ret_string.Length <= check_char + 1 + offset) // No check chars found or check char was already the 1st char
                    {
                        ret_string += '\x0a';
                    }
                    else
                    {
                        // When the overflowing character is itself a comma, check_char points at
                        // it, and breaking there would start the next line with the comma. The
                        // earlier separator is used instead when there is one.
                        if (c == ',' && prev_check_char != 0)
                        {
                            ret_string = ret_string.Insert(prev_check_char + offset, "\x0A");
                        }
                        else
                            ret_string = ret_string.Insert(check_char + offset, "\x0A");
                    }
                    // The tracking resets after each break so that the next break only considers
                    // separators after it, and offset grows by the newline just added.
                    check_char = 0;
                    prev_check_char = 0;
                    offset++;
                }
                ret_string += c;
            }
            // We may have newlines who are surrounded by spaces some
            // which spaces are good to keep (between words), and some which
            // need to be removed (before and after newlines). 

            string ret_string2 = "";
            // Drops spaces next to a newline, within the index bounds the checks allow. For
            // example, "hello\n world" becomes "hello\nworld" after a break was inserted before a
            // space.
            for (int i = 0; i < ret_string.Length; i++)
            {
                char c = ret_string[i];
                if (c == ' ')
                {
                    bool skip = false;
                    if (i + 1 < ret_string.Length - 1)
                    {
                        if (ret_string[i + 1] == '\n')
                            skip = true;
                    }
                    if (i - 1 > 0 && ret_string.Length >= 1)
                        if (ret_string[i - 1] == '\n')
                            skip = true;
                    if (!skip)
                        ret_string2 += c;
                }
                else
                    ret_string2 += c;
            }
            Logging.Finished();
            return ret_string2;
        }

        /// <summary>
        /// Returns a copy with the character at index replaced. An index outside the string gives
        /// an unchanged copy.
        /// </summary>
        private string ReplaceCharacter(string destination, int index, char new_char)
        {
            Logging.NewMethod("TableFormatting.cs", "ReplaceCharacter");
            string ret_val = "";

            int i = 0;

            foreach (char c in destination)
            {
                if (index == i)
                    ret_val += new_char;
                else
                    ret_val += destination[i];
                i++;
            }

            Logging.Finished();
            return ret_val;
        }

        /// <summary>
        /// Convert.ToInt32 rounds to the nearest integer, and the result is bumped up only when it
        /// is not above the value. So 2.3 gives 3, 2.7 gives 3, and a whole 2.0 gives 3.
        /// </summary>
        private double RoundUp(double value)
        {
            Logging.NewMethod("TableFormatting.cs", "RoundUp");
            int i = Convert.ToInt32(value);
            if (i <= value)
                i++;
            Logging.Finished();
            return i;
        }

        private void FormatColumns(Table t)
        {
            Logging.NewMethod("TableFormatting.cs", "FormatColumns");
            // for each of the columns, get a cell representing a max width and a 
            // header.
            // for each have each cell align to the left, adjust cell header or column so that
            // it has the maximum width.
            foreach (Column column in t.Columns)
            {
                column.Alignment = column.Alignment; // temp fix, otherwise alignment is set to right for all columns after the first

                // Middle alignment is not pushed down to row cells, so those cells keep the
                // alignment they already have. Any other column alignment is copied onto that
                // column's cell in every row.
                if (column.Alignment != TextAlignment.Middle)
                {
                    foreach (Row row in t.Rows)
                    {
                        Cell cell = row.GetCell(column.Name);
                        if (cell != null)
                            cell.align = column.Alignment;
                    }
                }
                // A zero column width is measured from the header text only. Wider data cells are
                // wrapped to this width later in FormatRows, not widened.
                if (column.Width == 0)
                {
                    column.Width = draw_mode.GetCADWidth(column.header_cell.value);
                }
            }
            Logging.Finished();
        }

        /// <summary>
        /// Counts lines as one more than the number of newlines, so an empty string gives 1.
        /// </summary>
        private double GetTextHeight(string text)
        {
            Logging.NewMethod("TableFormatting.cs", "GetTextHeight");
            double ret_val = 1;
            foreach (Char c in text)
            {
                if (c == '\n')
                    ret_val++;
            }
            Logging.Finished();
            return ret_val;
        }

        /// <summary>
        /// Returns the longest line in characters. The newline counts toward the line it ends, so
        /// "ab\nc" gives 3.
        /// </summary>
        private double GetTextLength(string text)
        {
            Logging.NewMethod("TableFormatting.cs", "GetTextLength");
            double max = 0;
            double current = 0;

            foreach (char c in text)
            {
                current++;
                if (current > max)
                    max = current;
                if (c == '\n')
                {
                    current = 0;
                }
            }
            Logging.Finished();
            return max;
        }

        // Split Table Function
        // This function takes a table and creates a set of tables
        // with appropriate size columns and rows.  It will split columns first, and then rows
        public List<_Table> SplitTable(double table_width, double table_height, TableDrawing draw_mode, out int table_columns)
        {
            // Formatting runs here, so callers do not format first; an extra FormatTable call
            // would add the buffers twice. table_columns reports how many width pages there are.
            // The result lists every height page of the first width page, then those of the
            // second, and so on.
            FormatTable(draw_mode);
            // create a clone of the set, which we can modify and remove cells from.
            Table clone = this.Clone();

            List<_Table> width_table = SplitColumns(clone, table_width);
            table_columns = width_table.Count;
            List<_Table> table_page = new List<_Table>();
            foreach (_Table __table in width_table)
            {
                List<_Table> _t = SplitRows(__table, table_height);
                foreach (_Table __t in _t)
                    table_page.Add(__t);
            }
            return table_page;
        }

        #region Split tables

        /// <summary>
        /// Each pass builds one page. Cells that are fixed, or that sit in a fixed column, are
        /// copied onto every page and stay in the source table. Movable cells are removed from the
        /// source once they are placed. The loop runs until UnFixedCellsExist finds no movable cell
        /// left, and each page records its index as X.
        /// </summary>
        private List<_Table> SplitColumns(Table table, double table_width)
        {
            List<_Table> tables = new List<_Table>();
            int page_count = 0;

            // continue running this loop until all non-fixed cells
            // have been removed into a table
            while (UnFixedCellsExist(table))
            {
                // The loop ends only when every unfixed cell has moved. Each row moves at least its
                // next unfixed cell per pass when its leading fixed cells fit table_width.
                _Table page = new _Table(new Table(), page_count, 0);
                // We will run through rows, mutating them, until the width
                // of the table is larger than the required width.
                for (int row = 1; row <= table.RowCount; row++)
                {
                    double total_width = 0;
                    bool moved = false;
                    for (int col = 1; col <= table.ColumnCount; col++)
                    {
                        Cell cell = table.GetCell(col, row);
                        if (cell == null)
                            continue;

                        double cell_width = cell.Width;
                        // A cell is fixed either by its own flag or because CellInFixedColumn
                        // finds it under a fixed column.
                        bool movable = !cell.fixed_cell && !table.CellInFixedColumn(cell, row, col);
                        // The row stops at the first cell that does not fit, even if a narrower
                        // cell further right would, unless it is the row's first movable cell on
                        // this page. Each page therefore holds a contiguous run of
                        // columns, and the rest of the row goes to the next page.
                        if (cell_width + total_width > table_width && (moved || !movable))
                        {
                            break;
                        }
                        total_width += cell_width;
                        page.Value.SetCell(cell, row, col);
                        if (movable)
                        {
                            table.RemoveCell(col, row);
                            moved = true;
                        }
                    }
                }

                page_count++;
                tables.Add(page);
            }
            return tables;
        }

        /// <summary>
        /// Works column by column on one width page, removing movable cells from that page's table
        /// until none remain. Each page keeps the width page's X and records its own index as Y.
        /// Header cells and fixed cells are not movable, so they repeat on every height page.
        /// </summary>
        private List<_Table> SplitRows(_Table _table, double table_height)
        {
            Table table = _table.Value;
            List<_Table> tables = new List<_Table>();
            int page_count = 0;

            // continue running this loop until all non-fixed cells
            // have been removed into a table
            while (UnFixedCellsExist2(table))
            {
                _Table page = new _Table(new Table(), _table.X, page_count);
                // We will run through columns, mutating them, until the height
                // of the table is larger than the required height.
                for (int col = 1; col <= table.ColumnCount; col++)
                {
                    double total_height = 0;
                    bool moved = false;
                    for (int row = 1; row <= table.RowCount; row++)
                    {
                        Cell cell = table.GetCell(col, row);
                        // In the header band rows, a column with no cell of its own still reserves
                        // the height of that row's column 1 cell, which spans the band. This keeps
                        // each column's height budget in line with the header rows above it.
                        if (row <= Table.header_rows)
                        {
                            if (cell == null)
                            {
                                Cell cell_1 = table.GetCell(1,row);
                                if (cell_1 == null)
                                    continue;

                                double cell_height_1 = cell_1.Height;
                                if (cell_height_1 + total_height > table_height)
                                {
                                    break;
                                }
                                total_height += cell_height_1;
                                continue;
                            }
                        }


                        if (cell == null)
                            continue;

                        double cell_height = cell.Height;
                        bool movable = !cell.fixed_cell && !cell.header_cell;
                        if (cell_height + total_height > table_height && (moved || !movable))
                        {
                            break;
                        }
                        total_height += cell_height;
                        page.Value.SetCell(cell, row, col);
                        if (movable)
                        {
                            table.RemoveCell(col, row);
                            moved = true;
                        }
                    }
                }
                page_count++;
                tables.Add(page);
            }
            return tables;
        }

        private void RemoveEmptyCells(Table table)
        {

        }

        /// <summary>
        /// True when some placed cell is movable for SplitColumns: not flagged fixed and not in a
        /// fixed column.
        /// </summary>
        private bool UnFixedCellsExist(Table table)
        {
            for (int row = 1; row <= table.RowCount; row++)
            {
                for (int col = 1; col <= table.ColumnCount; col++)
                {
                    Cell cell = table.GetCell(col, row);
                    if (cell == null)
                        continue;
                    if (!cell.fixed_cell)
                    {
                        if (!table.CellInFixedColumn(cell, row, col))
                            return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Same test as UnFixedCellsExist, but header cells also count as unmovable, to match the
        /// movable rule in SplitRows.
        /// </summary>
        private bool UnFixedCellsExist2(Table table)
        {
            for (int row = 1; row <= table.RowCount; row++)
            {
                for (int col = 1; col <= table.ColumnCount; col++)
                {
                    Cell cell = table.GetCell(col, row);
                    if (cell == null)
                        continue;
                    if (!cell.fixed_cell)
                    {
                        if (!table.CellInFixedColumn(cell, row, col))
                            if (!cell.header_cell)
                                return true;
                    }

                }
            }
            return false;
        }

        #endregion

        /// <summary>
        /// Pairs a Cell with its grid position for the flat Cells list. The same Cell object can be
        /// placed in more than one table, as the split pages do.
        /// </summary>
        private class CCell
        {
            public int row = 0;
            public int col = 0;
            public Cell _cell = null;
            public CCell(Cell cell, int Row, int Col)
            {
                row = Row;
                col = Col;

                _cell = cell;
            }
        }

        /// <summary>
        /// One output page: the table of placed cells, its column page index X and row page index
        /// Y. total_width is computed once from the table when the wrapper is built and is not
        /// updated when cells are added later.
        /// </summary>
        public class _Table
        {
            public Table Value = null;
            public int X = 0;
            public int Y = 0;
            public double total_width = 0;
            public _Table(Table value, int x, int y)
            {
                Value = value;
                X = x;
                Y = y;
                total_width = value.GetWidth();
            }
        }

    }

    /// <summary>
    /// Holds three coordinates as plain public fields, with no AutoCAD types involved.
    /// </summary>
    public class _Point3d
    {
        public double X = 0;
        public double Y = 0;
        public double Z = 0;
        public _Point3d(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }
    }
}
