/*
 * Builds the outfall input window and fills its alignment drop-down with the names of the
 * alignments returned by Alignments.GetAlignments().
 */
using PELTELIN.CADD.Bentley.Connect;
using System.Windows.Forms;

namespace BrareLor {
    public partial class BrareLorForm : Form {
        public BrareLorForm() {
            // Must come first, because the combo box filled by LoadAlignments is only created
            // inside InitializeComponent.
            this.InitializeComponent();
            this.LoadAlignments();
        }

        private void LoadAlignments() {
            foreach (var alignment in Alignments.GetAlignments()) {
                comboBoxAlignment.Items.Add(alignment.Name);
            }
        }

        private void FormMain_FormClosing(object sender, FormClosingEventArgs e) {

        }
    }
}
