/*
 * Groups a column's cells, seeded with its header cell, and pushes column-level settings down to
 * them. Setting Width copies the value to every cell in the list, while setting Alignment skips
 * the header cell so it keeps its own alignment.
 */
using System.Collections.Generic;

namespace TRNSport
{
    internal class Column
    {
        private List<Cell> cells = null;
        public int row;
        public int col;
        public Cell header_cell = null;
        public string Name { get => name; set => name = value; }
        private double width;
        public double Width
        {
            get
            {
                return width;
            }
            set
            {
                foreach (Cell c in cells)
                    c.Width = value;
                width = value;
            }
        }
        public bool fixed_col = false;
        private TextAlignment align = TextAlignment.Middle;
        public TextAlignment Alignment
        {
            get
            {
                return align;
            }
            set
            {
                foreach (Cell c in cells)
                {
                    if (!ReferenceEquals(c, header_cell))
                        c.align = value;
                }
                align = value;
            }
        }
        private string name = "";
        public Column(string name, int Row, int Col, bool Fixed_Col, Cell Header_Cell)
        {
            // The list must exist before Width is assigned below, since the Width setter iterates
            // over it.
            cells = new List<Cell>();
            cells.Add(Header_Cell);
            Header_Cell.fixed_cell = Fixed_Col;
            fixed_col = Fixed_Col;
            header_cell = Header_Cell;
            col = Col;
            row = Row;
            Name = name;
            // Going through the setter stores the header's width and keeps the column and its
            // header cell in step.
            Width = Header_Cell.Width;
            header_cell.header_cell = true;
        }
    }
}
