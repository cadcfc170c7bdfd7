using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX
{
    /// <summary>
    /// The navigator's Sheet tab (declared nowhere; written from SheetNavigator's calls): a list of the index's sheets
    /// (SheetMetadata rows of the navigator data set, by display number) and the chosen sheet's fields. The view shows
    /// the sheet and keeps no edits of its own, so SaveChanges has nothing to save (NO_CHANGES); CANCEL is the answer
    /// that stops the navigator's tab change.
    /// </summary>
    internal class SingleSheetView : UserControl
    {
        internal readonly int NO_CHANGES = 0;
        internal readonly int SAVED = 1;
        internal readonly int CANCEL = 2;

        private Application App;
        internal ComboBox cboSheets;
        internal DataGridView gridFields;

        internal SingleSheetView(Application app)
        {
            App = app;
            cboSheets = new ComboBox();
            gridFields = new DataGridView();
            SuspendLayout();
            cboSheets.DropDownStyle = ComboBoxStyle.DropDownList;
            cboSheets.Location = new Point(8, 8);
            cboSheets.Size = new Size(300, 21);
            cboSheets.Name = "cboSheets";
            cboSheets.SelectedIndexChanged += new EventHandler(cboSheets_SelectedIndexChanged);
            gridFields.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            gridFields.Location = new Point(8, 36);
            gridFields.Size = new Size(500, 300);
            gridFields.Name = "gridFields";
            gridFields.ReadOnly = true;
            gridFields.AllowUserToAddRows = false;
            gridFields.Columns.Add("Field", "Field");
            gridFields.Columns.Add("Value", "Value");
            Controls.Add(cboSheets);
            Controls.Add(gridFields);
            Name = "SingleSheetView";
            Size = new Size(516, 344);
            ResumeLayout(false);
        }

        private DataTable Sheets
        {
            get { return App.NavigatorDataSet == null ? null : App.NavigatorDataSet.Tables["SheetMetadata"]; }
        }

        /// <summary>Lists the sheets by display number (keep_selection keeps the chosen sheet where it still is).</summary>
        internal void LoadSheets(bool keep_selection)
        {
            string selected = keep_selection ? cboSheets.Text : "";
            cboSheets.Items.Clear();
            DataTable sheets = Sheets;
            if (sheets != null)
                foreach (DataRow row in sheets.Rows) cboSheets.Items.Add(Convert.ToString(row["SheetNumberDisplay"]));
            int index = cboSheets.Items.IndexOf(selected);
            if (index < 0 && cboSheets.Items.Count > 0) index = 0;
            cboSheets.SelectedIndex = index;
            if (index < 0) gridFields.Rows.Clear();
        }

        internal int SaveChanges()
        {
            return NO_CHANGES;
        }

        internal void RefreshInterface()
        {
            LoadSheets(true);
        }

        private void cboSheets_SelectedIndexChanged(object sender, EventArgs e)
        {
            gridFields.Rows.Clear();
            DataTable sheets = Sheets;
            if (sheets == null || cboSheets.SelectedIndex < 0) return;
            DataRow row = sheets.Rows[cboSheets.SelectedIndex];
            foreach (DataColumn column in sheets.Columns) gridFields.Rows.Add(column.ColumnName, Convert.ToString(row[column]));
        }
    }
}
