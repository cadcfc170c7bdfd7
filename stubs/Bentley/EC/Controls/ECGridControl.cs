// Stand-in for the host's EC content grid control (Bentley.EC.Controls.ECGridControl): a control holding the grid a content
// observer fills.
using System.Windows.Forms;

namespace Bentley.EC.Controls
{
    public class ECGridControl : UserControl
    {
        private readonly DataGridView grid = new DataGridView();

        public ECGridControl()
        {
            grid.Dock = DockStyle.Fill;
            grid.AllowUserToAddRows = false;
            grid.AllowUserToDeleteRows = false;
            Controls.Add(grid);
        }

        public DataGridView Grid
        {
            get { return grid; }
        }
    }
}
