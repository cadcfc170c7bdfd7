/*
 * Lets a user edit a list of fluid losses, each a depth and a percentage, in a grid. On load the
 * caller's entries are copied into a new list that the binding source exposes to the grid. Rows
 * are removed by right-clicking and choosing Delete, and depth cells are kept until they parse to
 * a non-negative number. Save replaces the contents of the caller's list with the edited copies,
 * sorted. Cancel just closes, leaving the caller's list as it was.
 */
using PELTELIN.CADD.Common.Xml;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace GeotechDataManager
{
    public partial class FluidLossForm : Form
    {

        /// <summary>
        /// This is the caller's own list object, so changes made to it in Save are visible to the
        /// caller after the form closes.
        /// </summary>
        private List<FluidLoss> fluidLosses;
        

        public FluidLossForm(List<FluidLoss> fluidLossesIn)
        {
            InitializeComponent();
            fluidLosses = fluidLossesIn;
        }
    


        private void FluidLossForm_Load(object sender, EventArgs e)
        {
            // Rows added, deleted or edited in the grid change only this new list of copies, not the
            // caller's list or its fluid losses, until Save copies it back.
            List<FluidLoss> bindingList = new List<FluidLoss>();
            bindingList.AddRange(fluidLosses.ConvertAll(loss => new FluidLoss { Depth = loss.Depth, Percentage = loss.Percentage }));
            fluidLossBindingSource.DataSource = bindingList;
        }



        /// <summary>
        /// The grid is bound to the copied list, so removing a row here also removes that entry
        /// from the list that Save later reads.
        /// </summary>
        private void DeleteFluidLoss(DataGridView dataGridView)
        {
            foreach (DataGridViewRow row in dataGridView.SelectedRows)
            {
                dataGridView.Rows.Remove(row);
            }
        }

        private void dataGridViewFluidLosses_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                // HitTest returns row -1 for the header or for empty space, which the next check
                // rejects.
                int rowIndex = dataGridViewFluidLosses.HitTest(e.X, e.Y).RowIndex;

                // one of the hit test include the column header or outside the cells
                if (rowIndex >= 0 && !dataGridViewFluidLosses.Rows[rowIndex].IsNewRow)
                {
                    // With MultiSelect off, selecting the clicked row replaces any earlier
                    // selection, so Delete removes exactly the row that was right-clicked.
                    dataGridViewFluidLosses.Rows[rowIndex].Selected = true;
                    contextMenuStripDelete.Show(dataGridViewFluidLosses, new System.Drawing.Point(e.X, e.Y));
                }
            }
        }

        private void deleteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            DeleteFluidLoss(dataGridViewFluidLosses);
        }

        private void dataGridViewFluidLosses_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {

            // The column is matched by its header text, so Percentage cells are never checked
            // here.
            if(dataGridViewFluidLosses.Columns[e.ColumnIndex].HeaderText != "Depth")
            {
                // only validating depth cells
                return;
            }
                               
            // Blank or non-numeric text fails here. Setting Cancel keeps the user in the cell
            // until the value is fixed or the edit is abandoned.
            if (!double.TryParse(e.FormattedValue.ToString(), out double depth))
            {
                e.Cancel = true;
                MessageBox.Show("Depth Must be a Positive Numeric Value or \r\nDelete Row by Right Clicking a Blue Cell and selecting \"Delete\".", 
                    "Fluid Loss Validation", MessageBoxButtons.OK, MessageBoxIcon.Error);

                (dataGridViewFluidLosses.EditingControl as TextBox)?.SelectAll();
            }
            else if(depth < 0)
            {
                // Only values below zero are refused, so a depth of 0 is accepted.
                e.Cancel = true;
                MessageBox.Show("Depth Must be a Positive Numeric Value or \r\nDelete Row by Right Clicking a Blue Cell and selecting \"Delete\".", 
                    "Fluid Loss Validation", MessageBoxButtons.OK, MessageBoxIcon.Error);

                (dataGridViewFluidLosses.EditingControl as TextBox)?.SelectAll();
            }
        }

        private void buttonSave_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                // The list is cleared and refilled in place rather than reassigned, because the
                // caller holds the same reference. The cast relies on Load having set the
                // DataSource to a List<FluidLoss>.
                this.fluidLosses.Clear();
                this.fluidLosses.AddRange((List<FluidLoss>)fluidLossBindingSource.DataSource);
                // With no comparer given, Sort uses FluidLoss's default comparison. If that
                // comparison throws, the catch below reports the error and the form stays open.
                fluidLosses.Sort();
                MessageBox.Show("Changes Successfully Saved.", "Geotechnical Data Manager", MessageBoxButtons.OK, MessageBoxIcon.Information);
                Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to Save Changes\n\nError: " + ex.Message, "Geotechnical Data Manager", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Closing without Save discards the copied list, and the caller's list is unchanged.
        /// </summary>
        private void buttonCancel_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
