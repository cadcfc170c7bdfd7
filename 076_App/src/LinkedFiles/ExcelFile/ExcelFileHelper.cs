/*
 * Array2D holds a 2D array as a list of rows so cells can be deleted by a predicate. The remaining
 * cells in a row shift left, emptied rows are dropped, and GetArray rebuilds a rectangular array
 * padded with default values. TableSplitting.SplitTable trims a CCell grid to its used area, then
 * chooses column ranges that fit table_width and row ranges that fit table_height. A range never
 * ends inside a merged block. Every column range is paired with every row range to make one Table
 * page. Each page gets the title cell, the repeated header rows and its body cells, plus an X/Y
 * offset computed from the widths and heights of the pages before it.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace App.LinkedFiles.ExcelFile
{
    public class Array2D<T>
    {
        /// <summary>
        /// Stays null until Set is called; DeleteWhere and GetArray need Set to have been called
        /// first.
        /// </summary>
        List<List<T>> Table = null;

        /// <summary>
        /// Dimension 0 of the array becomes the row index, so array[y, x] ends up in Table[y][x].
        /// </summary>
        public void Set(T[,] array)
        {
            Table = new List<List<T>>();

            for (int y = 0; y < array.GetLength(0); y++)
            {
                List<T> a = new List<T>();
                Table.Add(a);

                for (int x = 0; x < array.GetLength(1); x++)
                {
                    a.Add(array[y, x]);
                }
            }
        }

        public void DeleteWhere(Func<T, bool> testDelete)
        {
            for (int y = 0; y < Table.Count; y++)
            {
                List<T> a = Table[y];

                for (int x = 0; x < a.Count; x++)
                {
                    T cell = a[x];

                    if (testDelete(cell))
                    {
                        a.Remove(cell);
                        // Later cells shift left after a removal, so x is stepped back to test the
                        // cell now at this index. For example, deleting zeros from [1,0,2] gives
                        // [1,2].
                        x--;
                    }
                }
                if (a.Count == 0)
                {
                    Table.Remove(a);
                    // Same re-check for rows: the next row moves into index y once an emptied row
                    // is removed.
                    y--;
                }
            }
        }

        /// <summary>
        /// Width is the longest row, and shorter rows are padded with default(T). Rows of lengths 3
        /// and 1 give a 2×3 array with two default cells in the second row.
        /// </summary>
        public T[,] GetArray()
        {
            int max_x = 0;

            foreach (var row in Table)
            {
                if (row.Count > max_x)
                    max_x = row.Count;
            }

            int max_y = Table.Count;

            T[,] array = new T[max_y, max_x];

            for (int y = 0; y < max_y; y++)
            {
                for (int x = 0; x < max_x; x++)
                {
                    array[y, x] = x < Table[y].Count ? Table[y][x] : default(T);
                }
            }
            return array;
        }
    }

    /// <summary>
    /// A single page produced by SplitTable: its cells and its X/Y offset from the first page.
    /// </summary>
    public class Table
    {
        public CCell[,] Cells;
        public double X;
        public double Y;
    }

    public static class TableSplitting
    {
        /// <summary>
        /// Start and End are inclusive column or row indexes. Num is the range's position in the
        /// list, and StartD is its offset along the split direction.
        /// </summary>
        private class Range
        {
            public int Start  = 0;
            public int End    = 0;
            public int Num    = 0;
            public double StartD = 0;
        }

        /// <summary>
        /// Throws if the table cannot be cut at an allowed column or row. Pages are returned column
        /// range first: all row ranges for the first column range, then all row ranges for the
        /// next.
        /// </summary>
        public static Table[] SplitTable(CCell[,] cells, 
            bool titleCell,
            int header_rows, 
            double table_width, 
            double table_height,
            double arrayX,
            double arrayY)
        {
            int titleRows = 0;
            int titleCols = 0;
            double titleHeight = 0;
            // A width of zero or less removes the width limit, so all columns end up in one
            // vertical part.
            if (table_width <= 0) table_width = double.MaxValue;

            // The title's size is taken from cell [0,0], or from its merged block, before unused
            // cells are trimmed.
            if (titleCell)
            {
                if (cells[0, 0].MergedCells != null)
                {
                    titleHeight = cells[0, 0].MergedHeight;
                    titleRows = cells[0, 0].MergedCells.GetLength(0);
                    titleCols = cells[0, 0].MergedCells.GetLength(1);
                }
                else
                {
                    titleHeight = cells[0, 0].Height;
                    titleRows = 1; titleCols = 1;
                }
            }

            //Check for unused cells and remove them
            cells = GetUsedRange(cells);

            double header_height = 0;

            //Split Tables Vert and Horz
            List<Range> verts =
                SplitVert(cells, table_width, titleRows);

            // Title rows are counted as header rows here, so their height is taken out of every
            // page's height budget and added to header_height.
            List<Range> horzs =
                SplitHorz(cells, table_height, header_rows + titleRows, out header_height);

            //If there is only one vertical part the title becomes part of the header
            if (verts.Count <= 1)
            {
                header_rows += titleRows;
                titleCell = false;
                titleRows = 0;
                titleCols = 0;
                titleHeight = 0;
            }

            //Caculate Vert.StartDistances
            double dist = 0;
            foreach (Range r in verts)
            {
                r.StartD = dist;
                if (titleCell)
                    dist += table_width;
                else
                { 
                    for (int i = r.Start; i <= r.End; i++)
                        dist += cells[0,i].Width;
                }
                dist += arrayX;
            }

            //Caculate Horz.StartDistances
            dist = 0;
            foreach (Range r in horzs)
            {
                r.StartD = dist;
                for (int i = r.Start; i <= r.End; i++)
                    dist -= cells[i, 0].Height;
                dist -= arrayY;
                dist -= header_height;
            }

            //Cut 2D table
            List<Table> result = new List<Table>();
            for (int iVert = 0; iVert < verts.Count; iVert++)
            {  
                for (int iHorz = 0; iHorz < horzs.Count; iHorz++)
                {
                    Table t = new Table();

                    Range vert = verts[iVert];
                    Range horz = horzs[iHorz];
                    int rows = horz.End - horz.Start + 1;
                    int cols = vert.End - vert.Start + 1;

                    // With a title, the title rows sit on top but only [0,0] is filled; the other
                    // title-row cells stay null.
                    CCell[,] table = new CCell[rows + header_rows + titleRows, cols];

                    if (titleCell)
                    {
                        CCell titlec = cells[0, 0];

                        // The title cell is stretched to the full table width. Its right and
                        // bottom borders are copied from the right column and the bottom row of
                        // its merged block.
                        titlec.Height = titlec.MergedHeight == 0 ? titlec.Height : titlec.MergedHeight;
                        titlec.Width = table_width;
                        titlec.MergedWidth = table_width;

                        if (titlec.MergedCells != null)
                        {
                            titlec.RightLine =
                                titlec.MergedCells[0, titlec.MergedCells.GetLength(1) - 1].RightLine;
                            titlec.BottomLine =
                                titlec.MergedCells[titlec.MergedCells.GetLength(0) - 1, 0].BottomLine;
                        }

                        table[0, 0] = titlec;
                    }

                    //Fill header rows
                    for (int iVert2 = vert.Start; iVert2 <= vert.End; iVert2++)
                    {
                        // The same header rows, taken from just below the title, are copied onto
                        // every page.
                        for (int iRow = titleRows; iRow < header_rows + titleRows; iRow++)
                        {  
                            CCell c = cells[iRow, iVert2];
                            table[iRow, iVert2 - vert.Start] = c;
                        }
                    }

                    for (int iVert2 = vert.Start; iVert2 <= vert.End; iVert2++)
                    {
                        for (int iHorz2 = horz.Start; iHorz2 <= horz.End; iHorz2++)
                        {
                            CCell c = cells[iHorz2, iVert2];
                            table[titleRows + header_rows + (iHorz2 - horz.Start), iVert2 - vert.Start] = c;
                        }
                    }

                    t.X = vert.StartD;
                    t.Y = horz.StartD;
                    t.Cells = table;
                    result.Add(t);
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Works left to right along the first row below the title, adding up widths until the next
        /// column would exceed table_width or the last column is reached. It then steps back to the
        /// nearest column where no merged block extends past the cut. With widths 10,10,10 and a
        /// limit of 25, it cuts after column 1 and then puts column 2 in a range of its own.
        /// </summary>
        static List<Range> SplitVert(CCell[,] cells, double table_width, int titleRows)
        {
            int iStart = 0;
            int iNum = 0;
            double currentWidth = 0;
            int iRow = titleRows;
            List<Range> verts = new List<Range>();
            int iMax = cells.GetLength(1);
            for (int iCell = 0; iCell < cells.GetLength(1); iCell++)
            {
                CCell cell = cells[iRow, iCell];

                // When the last column still fits, iCell is moved past the end so the step-back
                // search starts at the last column itself.
                if (currentWidth + cell.Width <= table_width &&
                    iCell == cells.GetLength(1) - 1) iCell++;

                if (currentWidth + cell.Width > table_width ||
                   (currentWidth + cell.Width <= table_width && iCell >= cells.GetLength(1) - 1))
                {
                    currentWidth = 0;

                    bool found = false;
                    // A column can end a range only if, in every row below the title, its cell is
                    // unmerged or lies in the rightmost column of its merged block.
                    for (int iEnd = iCell - 1; iEnd >= iStart; iEnd--)
                    {
                        bool OK = true;
                        for (int row = titleRows; row < cells.GetLength(0); row++)
                        {
                            CCell end = cells[row, iEnd];
                            CCell[,] merge = end.MergedCells;

                            if (merge == null || MergedEndHorz(merge, end))
                                continue;

                            OK = false;
                            break;
                        }

                        if (OK)
                        {
                            Range range = new Range();

                            range.Start = iStart;
                            range.End = iEnd;
                            range.Num = iNum;

                            verts.Add(range);

                            // The loop increment then resumes at iEnd + 1, the start of the next
                            // range.
                            iCell = iEnd;
                            iStart = iEnd + 1;
                            iNum++;

                            found = true;
                            break;
                        }
                    }
                    // Also reached when a single column is wider than table_width, because the
                    // search range is then empty.
                    if (!found)
                        throw new Exception("Unable to split table! Table Width in xml is too small.");
                }
                else
                {
                    currentWidth += cell.Width;
                }
            }
            return verts;
        }

        /// <summary>
        /// Header heights are taken from column 0 and subtracted from table_height first, so each
        /// page's body gets only what remains. The total header height is returned in
        /// header_height. Rows are grouped the same way SplitVert groups columns.
        /// </summary>
        static List<Range> SplitHorz(CCell[,] cells, double table_height, int header_rows, out double header_height)
        {
            header_height = 0;

            for (int iRow = 0; iRow < header_rows; iRow++)
            {
                CCell cell = cells[iRow, 0];
                table_height -= cell.Height;
                header_height += cell.Height;
            }

            int iStart = header_rows;
            int iNum = 0;
            double currentHeight = 0;
            List<Range> horzs = new List<Range>();
            int iMax = cells.GetLength(0);
            for (int iCell = header_rows; iCell < cells.GetLength(0); iCell++)
            {
                CCell cell = cells[iCell, 0];

                if (currentHeight + cell.Height <= table_height &&
                    iCell == cells.GetLength(0) - 1) iCell++;

                if (currentHeight + cell.Height > table_height ||
                   (currentHeight + cell.Height <= table_height && iCell >= cells.GetLength(0) - 1))
                {
                    currentHeight = 0;

                    bool found = false;
                    for (int iEnd = iCell - 1; iEnd >= iStart; iEnd--)
                    {
                        bool OK = true;
                        // A row can end a range only if every cell in it is unmerged or lies in
                        // the bottom row of its merged block.
                        for (int col = 0; col < cells.GetLength(1); col++)
                        {
                            CCell end = cells[iEnd, col];
                            CCell[,] merge = end.MergedCells;

                            if (merge == null || MergedEndVert(merge, end))
                                continue;

                            OK = false;
                            break;
                        }

                        if (OK)
                        {
                            Range range = new Range();

                            range.Start = iStart;
                            range.End = iEnd;
                            range.Num = iNum;

                            horzs.Add(range);

                            iCell = iEnd;
                            iStart = iEnd + 1;
                            iNum++;

                            found = true;
                            break;
                        }
                    }
                    if (!found)
                        throw new Exception("Unable to split table! Table Height in xml is too small.");
                }
                else
                {
                    currentHeight += cell.Height;
                }
            }
            return horzs;
        }

        /// <summary>
        /// True when isMergedEnd matches, by ==, one of the cells in the merged block's bottom row.
        /// </summary>
        private static bool MergedEndVert(CCell[,] merged, CCell isMergedEnd)
        {
            for (int col = 0; col < merged.GetLength(1); col++)
            {
                CCell cell = merged[merged.GetLength(0) - 1, col];
                if (cell == isMergedEnd) return true;
            }
            return false;
        }

        /// <summary>
        /// True when isMergedEnd matches, by ==, one of the cells in the merged block's rightmost
        /// column.
        /// </summary>
        private static bool MergedEndHorz(CCell[,] merged, CCell isMergedEnd)
        {
            for (int row = 0; row < merged.GetLength(0); row++)
            {
                CCell cell = merged[row, merged.GetLength(1) - 1];
                if (cell == isMergedEnd) return true;
            }
            return false;
        }

        /// <summary>
        /// Finds the largest row and column holding a non-blank value or any border, then keeps the
        /// block from [0,0] to that corner. The result is at least 1×1, and leading empty rows and
        /// columns are kept.
        /// </summary>
        private static CCell[,] GetUsedRange(CCell[,] cells)
        {
            int maxRow = 0;
            int maxCol = 0;

            for (int iRow = 0; iRow < cells.GetLength(0); iRow++) 
            {
                for (int iCol = 0; iCol < cells.GetLength(1); iCol++)
                {
                    CCell cell = cells[iRow, iCol];

                    bool used = false;
                    bool lines = false;
                    bool extra = false;
                    if (cell.Value != null && cell.Value.Trim() != "") used = true;
                    if (cell.RightLine != LineType.None) used = true;
                    if (cell.BottomLine != LineType.None) used = true;
                    // In a cell with no value and no right or bottom border, a left border does
                    // not extend the column bound. A top border alone, with no left border, does
                    // not extend the row bound.
                    if (cell.LeftLine != LineType.None) { if (!used) extra = true; used = true; }
                    if (cell.TopLine != LineType.None) { if (!used) lines = true; used = true; }

                    if (used)
                    {
                        if (iRow > maxRow && !lines) maxRow = iRow;
                        if (iCol > maxCol && !extra) maxCol = iCol;
                    }
                }
            }

            CCell[,] table = new CCell[maxRow + 1, maxCol + 1];
            for (int iRow = 0; iRow < table.GetLength(0); iRow++)
            for (int iCol = 0; iCol < table.GetLength(1); iCol++)
            {
                CCell cell = cells[iRow, iCol];
                table[iRow, iCol] = cell;
            }

            return table;
        }
    }
}
