using System.Collections.Generic;
using System.Windows.Forms;

namespace Rebar
{
    /// <summary>
    /// Lists the rows an import could not bring in because their bar type is not supported: structure, unit,
    /// bar type and the file's line.
    /// </summary>
    public class UnsupportedBarTypeForm : Form
    {
        private readonly ListView list = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };

        public UnsupportedBarTypeForm(List<UnsupportedBarType> rows)
        {
            Text = "Unsupported Bar Types";
            ClientSize = new System.Drawing.Size(640, 300);
            list.Columns.Add("Structure", 100);
            list.Columns.Add("Unit", 100);
            list.Columns.Add("Bar Type", 70);
            list.Columns.Add("Line", 360);
            foreach (UnsupportedBarType row in rows)
            {
                list.Items.Add(new ListViewItem(new[] { row.Unit, row.Subunit, row.BarType, row.Card }));
            }
            Controls.Add(list);
        }
    }
}
