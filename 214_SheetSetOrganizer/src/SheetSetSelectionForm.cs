using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace SheetSetOrganizer
{
    /// <summary>
    /// Plot › Sheets by Sheet Set: the project's sheet sets with a check box each; Plot plots the sheets of the checked
    /// ones (through the main window) and closes.
    /// </summary>
    public class SheetSetSelectionForm : Form
    {
        private readonly List<ECSO_SheetSetData> sheetSetDataList;
        private readonly CheckedListBox checkedListBoxSheetSets = new CheckedListBox { Left = 12, Top = 12, Width = 360, Height = 200, CheckOnClick = true };
        private readonly Button btnPlot = new Button { Text = "Plot", Left = 216, Top = 222, Width = 75 };
        private readonly Button btnCancel = new Button { Text = "Cancel", Left = 297, Top = 222, Width = 75, DialogResult = DialogResult.Cancel };

        public SheetSetSelectionForm(List<ECSO_SheetSetData> sheetSetDataListIn)
        {
            sheetSetDataList = sheetSetDataListIn;
            Text = "Plot Sheets by Sheet Set";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new Size(384, 256);
            Controls.AddRange(new Control[] { checkedListBoxSheetSets, btnPlot, btnCancel });
            CancelButton = btnCancel;
            foreach (ECSO_SheetSetData sheetSetData in sheetSetDataList)
            {
                checkedListBoxSheetSets.Items.Add(Path.GetFileNameWithoutExtension(sheetSetData.FileName));
            }
            btnPlot.Click += btnPlot_Click;
            btnCancel.Click += (s, e) => Close();
        }

        private void btnPlot_Click(object sender, EventArgs e)
        {
            List<ECSO_SheetSetData> selected = checkedListBoxSheetSets.CheckedIndices.Cast<int>().Select(i => sheetSetDataList[i]).ToList();
            if (selected.Count == 0)
            {
                MessageBox.Show("Please select at least one Sheet Set to plot.", "Plot Sheets by Sheet Set", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            Close();
            Program.mainForm.PlotSheetSets(selected);
        }
    }
}
