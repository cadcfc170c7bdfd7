/*
 * A checklist dialog over a list of sheet models: each model's name becomes one row, in list
 * order. Select all sets every row, and OK turns the checked rows back into models.
 * returnSheetModels is public so the code showing the dialog can read it afterwards; it stays
 * empty unless OK's handler runs.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Bentley.Interop.MicroStationDGN;

namespace ORDGeotechnicalTools
{
    /// <summary>
    /// Lists the given sheet (drawing) models by name; OK returns the checked ones in returnSheetModels.
    /// </summary>
    public class FormSheetSelector : Form
    {
        internal readonly CheckedListBox checkedListBoxSheets = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
        internal readonly CheckBox checkBoxSelectAll = new CheckBox { Text = "Select all", Dock = DockStyle.Top };
        internal readonly Button buttonOK = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
        private readonly List<ModelReference> sheetModels;

        public List<ModelReference> returnSheetModels = new List<ModelReference>();

        public FormSheetSelector(List<ModelReference> sheetModels)
        {
            this.sheetModels = sheetModels;
            Text = "Select Sheets";
            Width = 320; Height = 360;
            foreach (ModelReference model in sheetModels)
                checkedListBoxSheets.Items.Add(model.Name);
            // Docking lays out the last added controls first, so the bottom button and the top
            // check box take their edges and the list fills the space that remains.
            Controls.Add(checkedListBoxSheets);
            Controls.Add(checkBoxSelectAll);
            Controls.Add(buttonOK);
            AcceptButton = buttonOK;
            checkBoxSelectAll.CheckedChanged += checkBoxSelectAll_CheckedChanged;
            buttonOK.Click += buttonOK_Click;
        }

        internal void checkBoxSelectAll_CheckedChanged(object sender, System.EventArgs e)
        {
            for (int i = 0; i < checkedListBoxSheets.Items.Count; i++)
                checkedListBoxSheets.SetItemChecked(i, checkBoxSelectAll.Checked);
        }

        internal void buttonOK_Click(object sender, System.EventArgs e)
        {
            // Checked indices map straight back to models because one row was added per model, in
            // the same order. The list is replaced before the button's dialog result ends a modal
            // showing.
            returnSheetModels = checkedListBoxSheets.CheckedIndices.Cast<int>().Select(i => sheetModels[i]).ToList();
        }
    }
}
