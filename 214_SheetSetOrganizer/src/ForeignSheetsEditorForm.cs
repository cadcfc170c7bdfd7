using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using PELTELIN.CADD.Common;

namespace SheetSetOrganizer
{
    /// <summary>
    /// Tools › Edit Foreign Sheets: the manifest's foreign sheets to edit or remove (Delete removes the selected rows);
    /// Save writes the manifest and shows the sheets again.
    /// </summary>
    public class ForeignSheetsEditorForm : Form
    {
        private readonly List<SSOManifestXMLData.ForeignSheetXMLData> foreignSheetsList;
        private readonly ForeignSheetsGrid dataGridViewForeignSheets = new ForeignSheetsGrid();
        private readonly Button btnSave = new Button { Text = "Save", Width = 75 };
        private readonly Button btnDelete = new Button { Text = "Delete", Width = 75 };
        private readonly Button btnCancel = new Button { Text = "Cancel", Width = 75, DialogResult = DialogResult.Cancel };

        public ForeignSheetsEditorForm(List<SSOManifestXMLData.ForeignSheetXMLData> foreignSheetsListIn)
        {
            foreignSheetsList = foreignSheetsListIn;
            Text = "Edit Foreign Sheets";
            ClientSize = new Size(760, 320);
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 34, FlowDirection = FlowDirection.RightToLeft };
            buttons.Controls.AddRange(new Control[] { btnCancel, btnSave, btnDelete });
            Controls.Add(dataGridViewForeignSheets);
            Controls.Add(buttons);
            CancelButton = btnCancel;
            dataGridViewForeignSheets.Load(foreignSheetsList);
            btnSave.Click += btnSave_Click;
            btnDelete.Click += btnDelete_Click;
            btnCancel.Click += (s, e) => Close();
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            foreach (DataGridViewRow row in dataGridViewForeignSheets.SelectedRows)
            {
                dataGridViewForeignSheets.Rows.Remove(row);
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            dataGridViewForeignSheets.Store();
            foreignSheetsList.RemoveAll(sheet => !KeptInGrid(sheet));
            DialogResult = DialogResult.OK;
            Close();
            Program.mainForm.SaveForeignSheets(null);
        }

        private bool KeptInGrid(SSOManifestXMLData.ForeignSheetXMLData sheet)
        {
            foreach (DataGridViewRow row in dataGridViewForeignSheets.Rows)
            {
                if (row.Tag == sheet) return true;
            }
            return false;
        }
    }
}
