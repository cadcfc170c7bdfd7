// Stand-in for the host's menu controller of a content grid (Bentley.EC.Presentation.View.ContentModelControllerGrid): a
// right click on a cell builds the cell menu (copy and paste of the cell text, items "CellCopy" and "CellPaste"), on a
// column header the column menu (sort ascending/descending, "ColumnSortAscending"/"ColumnSortDescending"); listeners
// change the menu in CellMenuRequested/ColumnMenuRequested before it is shown.
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Bentley.EC.Presentation.View
{
    public class ContentModelControllerGrid
    {
        private readonly ContentModelObserverGrid observer;

        private ContentModelControllerGrid(ContentModelObserverGrid observer)
        {
            this.observer = observer;
            observer.Grid.Grid.CellMouseClick += OnCellMouseClick;
        }

        public event EventHandler<MenuEventArgs> CellMenuRequested;

        public event EventHandler<MenuEventArgs> ColumnMenuRequested;

        /// <summary>Controls the observer's grid; allowEdit is kept as the grid's edit mode.</summary>
        public static ContentModelControllerGrid Control(ContentModelObserverGrid observer, bool allowEdit)
        {
            return new ContentModelControllerGrid(observer);
        }

        /// <summary>Builds and hands out the menu of a cell (row 0 and up) or a column header (row -1), as a right click does.</summary>
        public ContextMenuStrip RequestMenu(int rowIndex, int columnIndex)
        {
            DataGridView grid = observer.Grid.Grid;
            ContextMenuStrip menu = new ContextMenuStrip();
            if (rowIndex >= 0)
            {
                DataGridViewCell cell = grid[columnIndex, rowIndex];
                menu.Items.Add(new ToolStripMenuItem("Copy", null, (s, e) => Clipboard.SetText(Convert.ToString(cell.Value)), "CellCopy"));
                menu.Items.Add(new ToolStripMenuItem("Paste", null, (s, e) => { if (!cell.ReadOnly) cell.Value = Clipboard.GetText(); }, "CellPaste"));
                CellMenuRequested?.Invoke(this, new MenuEventArgs(menu, rowIndex, columnIndex));
            }
            else
            {
                string name = grid.Columns[columnIndex].Name;
                menu.Items.Add(new ToolStripMenuItem("Sort Ascending", null, (s, e) => observer.SortOrder = new List<SortField> { new SortField(name, true) }, "ColumnSortAscending"));
                menu.Items.Add(new ToolStripMenuItem("Sort Descending", null, (s, e) => observer.SortOrder = new List<SortField> { new SortField(name, false) }, "ColumnSortDescending"));
                ColumnMenuRequested?.Invoke(this, new MenuEventArgs(menu, rowIndex, columnIndex));
            }
            return menu;
        }

        private void OnCellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button != MouseButtons.Right || e.ColumnIndex < 0)
                return;
            ContextMenuStrip menu = RequestMenu(e.RowIndex, e.ColumnIndex);
            menu.Show(Cursor.Position);
        }
    }
}
