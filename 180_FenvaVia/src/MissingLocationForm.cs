using System.Collections.Generic;
using System.Windows.Forms;

namespace FenvaVia
{
    /// <summary>
    /// Lists the boreholes of the loaded file whose location or coordinates are missing (one line a borehole: its
    /// id, then what is missing).
    /// </summary>
    public class MissingLocationForm : Form
    {
        internal readonly ListBox listBoxMissing = new ListBox { Dock = DockStyle.Fill };
        internal readonly Button buttonOK = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };

        public MissingLocationForm(List<List<string>> locationSuccessInfo, List<List<string>> elevationSuccessInfo)
        {
            Text = "Missing Location Data";
            Width = 420; Height = 300;
            foreach (var info in new[] { locationSuccessInfo, elevationSuccessInfo })
                if (info != null)
                    foreach (List<string> row in info)
                        listBoxMissing.Items.Add(row[0] + ": " + string.Join(", ", row.GetRange(1, row.Count - 1)));
            Controls.Add(listBoxMissing);
            Controls.Add(buttonOK);
            AcceptButton = buttonOK;
        }
    }
}
