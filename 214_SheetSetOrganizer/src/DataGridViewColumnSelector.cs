/*
 * Shows a pop-up of column checkboxes when the user left-clicks the grid's top-left header cell,
 * and turns the menu's events into changes to column visibility. The parameterless constructor
 * hooks up the UserControlMenu events and wraps the control in an auto-closing ToolStripDropDown.
 * Assigning DataGridView moves the click handler from the old grid to the new one. Every click
 * re-initializes the menu from the current grid before showing it. Checking all columns, restoring
 * the default set, or saving the visible names closes the popup afterwards.
 */
using System.Windows.Forms;

namespace SheetSetOrganizer
{
    internal class DataGridViewColumnSelector
    {
        ToolStripDropDown mPopup;

        public DataGridView DataGridView
        {
            get { return dataGridView; }
            set
            {
                // The previous grid is unhooked first so it no longer opens this popup; assigning
                // null detaches without attaching anything.
                if (dataGridView != null)
                {
                    dataGridView.CellMouseClick -= mDataGridView_CellMouseClick;
                }
                dataGridView = value;
                if (dataGridView != null)
                {
                    dataGridView.CellMouseClick += mDataGridView_CellMouseClick;
                }
            }
        }
        DataGridView dataGridView = null;
        public int MaxHeight = 300;
        public int Width = 200;
        UserControlMenu pUserControl1 = new UserControlMenu();

        /// <summary>
        /// Chaining to this() creates the menu and popup before the setter attaches the click
        /// handler that uses them.
        /// </summary>
        public DataGridViewColumnSelector(DataGridView dgv) : this()
        {
            DataGridView = dgv;
        }

        private void mDataGridView_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left)
                return;

            // A row and column index of -1 together mean the corner header cell; clicks on column
            // headers, row headers or data cells are ignored.
            if (e.RowIndex == -1 && e.ColumnIndex == -1)
            {
                pUserControl1.Initialize(dataGridView);
                mPopup.Show(dataGridView.PointToScreen(new System.Drawing.Point(e.X, e.Y)));
            }
        }

        public DataGridViewColumnSelector()
        {
            pUserControl1.SaveEvent += OnSave;
            pUserControl1.CheckAllEvent += OnCheckAll;
            pUserControl1.CheckNoneEvent += OnSelectDefault;
            pUserControl1.CheckedChangedEvent += CheckedChangedEvent;

            var c = new ToolStripControlHost(pUserControl1);
            c.Padding = Padding.Empty;
            c.Margin = Padding.Empty;
            c.AutoSize = false;

            mPopup = new ToolStripDropDown();
            mPopup.Padding = Padding.Empty;
            mPopup.AutoClose = true;
            mPopup.Items.Add(c);
        }

        /// <summary>
        /// iIndex is used directly as a position in dataGridView.Columns, so it relies on the menu
        /// listing columns in the grid's order.
        /// </summary>
        public void CheckedChangedEvent(int iIndex, bool bChecked)
        {
            dataGridView.Columns[iIndex].Visible = bChecked;
        }

        private void OnCheckAll(object sender, System.EventArgs e)
        {
            CheckAll(true);
        }

        /// <summary>
        /// This is wired to CheckNoneEvent: it shows only the listed names, matched exactly, and
        /// hides every other column.
        /// </summary>
        private void OnSelectDefault(object sender, System.EventArgs e)
        {
            foreach (DataGridViewColumn column in dataGridView.Columns)
            {
                if (column.Name == "SheetNumber" || column.Name == "SheetTitle" 
                    || column.Name == "ComponentName" || column.Name == "AllowPlotting" 
                    || column.Name == "Signed" || column.Name == "FPID1" 
                    || column.Name == "County1" || column.Name == "PlotFilePath" || column.Name == "PlotFileCreateDateStr" || column.Name == "PlotFileModifiedDateStr")
                {
                    column.Visible = true;
                }
                else
                    column.Visible = false;
            }

            mPopup.Close();
        }

        private void CheckAll(bool bChecked)
        {
            foreach (DataGridViewColumn column in dataGridView.Columns)
            {
                column.Visible = bChecked;
            }
            mPopup.Close();
        }

        void OnSave(object sender, System.EventArgs e)
        {
            System.Collections.Generic.List<string> cols = new System.Collections.Generic.List<string>();

            // Visible column names are collected in Columns order and passed to the saving utility
            // as an array.
            foreach (DataGridViewColumn column in DataGridView.Columns)
            {
                if (column.Visible == true)
                {
                    cols.Add(column.Name);
                }
               
            }
            
            SheetSetOrganizerUtilities.SaveSheetColumnDisplaySettings(cols.ToArray());

            mPopup.Close();
        }
    }
}
