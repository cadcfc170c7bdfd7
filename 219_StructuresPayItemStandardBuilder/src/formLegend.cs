using System;
using System.Drawing;
using System.Windows.Forms;

namespace StructuresPayItemStandardBuilder
{
    /// <summary>
    /// Explains how MainForm draws the tree: bridges, pay items with standards, user added
    /// standards, and the three check states.
    /// </summary>
    public partial class formLegend : Form
    {
        public formLegend()
        {
            InitializeComponent();
            Font treeFont = new Font(Properties.Settings.Default.fontfamily, Properties.Settings.Default.fontsize);
            labelBridge.Font = new Font(treeFont, FontStyle.Bold | FontStyle.Underline);
            labelPayItem.Font = new Font(treeFont, FontStyle.Bold);
            labelPayItem.ForeColor = Color.DarkGreen;
            labelCustomPayItem.Font = new Font(treeFont, FontStyle.Bold);
            labelCustomPayItem.ForeColor = Color.DarkSeaGreen;
            labelStandard.Font = treeFont;
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
