using System;
using System.Windows.Forms;

namespace DrainageIndexSwapper
{
    /// <summary>Lists the replacements made: file, old text, new text.</summary>
    public partial class FormResults : Form
    {
        public FormResults()
        {
            InitializeComponent();
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
