using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using PELTELIN.CADD.Common;

namespace SheetSetOrganizer
{
    /// <summary>
    /// Tools › Import Foreign Sheets: the files picked, as foreign sheets to describe (number, title, name,
    /// description, component); Import adds them to the organizer's manifest and shows them in the sheet grid.
    /// </summary>
    public class ImportForeignSheetsForm : Form
    {
        private readonly List<SSOManifestXMLData.ForeignSheetXMLData> foreignSheetsList;
        private readonly ForeignSheetsGrid dataGridViewForeignSheets = new ForeignSheetsGrid();
        private readonly Button btnImport = new Button { Text = "Import", Width = 75 };
        private readonly Button btnCancel = new Button { Text = "Cancel", Width = 75, DialogResult = DialogResult.Cancel };

        public ImportForeignSheetsForm(List<SSOManifestXMLData.ForeignSheetXMLData> foreignSheetsListIn)
        {
            foreignSheetsList = foreignSheetsListIn;
            Text = "Import Foreign Sheets";
            ClientSize = new Size(760, 320);
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 34, FlowDirection = FlowDirection.RightToLeft };
            buttons.Controls.AddRange(new Control[] { btnCancel, btnImport });
            Controls.Add(dataGridViewForeignSheets);
            Controls.Add(buttons);
            CancelButton = btnCancel;
            dataGridViewForeignSheets.Load(foreignSheetsList);
            btnImport.Click += btnImport_Click;
            btnCancel.Click += (s, e) => Close();
        }

        private void btnImport_Click(object sender, EventArgs e)
        {
            dataGridViewForeignSheets.Store();
            DialogResult = DialogResult.OK;
            Close();
            Program.mainForm.SaveForeignSheets(foreignSheetsList);
        }
    }
}
