using System;
using System.Drawing;
using System.Windows.Forms;

namespace Rebar
{
    /// <summary>
    /// The tree and grid event handlers the form's Designer joins.
    /// </summary>
    public partial class MainForm
    {
        // The tree is drawn by the system; the pictures are cleared while the mouse is over it.
        private void TVunits_DrawNode(object sender, DrawTreeNodeEventArgs e)
        {
            e.DrawDefault = true;
        }

        private void TVunits_MouseEnter(object sender, EventArgs e)
        {
            mouseInTreeView = true;
            UpdateStyleDrawing("", -1);
        }

        private void TVunits_MouseLeave(object sender, EventArgs e)
        {
            mouseInTreeView = false;
        }

        // The current cell is what UpdateCellsThatAreReadOnly and the drawings read for "this row".
        private void DGVCards_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            currentCell = DGVCards.CurrentCell;
        }

        // A click on a drop-down cell opens its list at once.
        private void DGVCards_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex > -1 && e.ColumnIndex > -1 && DGVCards.Columns[e.ColumnIndex] is DataGridViewComboBoxColumn && !DGVCards.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly)
            {
                DGVCards.BeginEdit(true);
                if (DGVCards.EditingControl is ComboBox combo) combo.DroppedDown = true;
            }
        }

        private void DGVCards_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex > -1 && e.ColumnIndex > -1 && !DGVCards.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly)
            {
                DGVCards.BeginEdit(true);
            }
        }

        // Read-only (unused) legs show grey, whatever style a copied or pasted row brought along.
        private void DGVCards_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.RowIndex > -1 && e.ColumnIndex > -1 && DGVCards.Columns[e.ColumnIndex].Name != "CardStatus" && DGVCards.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly)
            {
                e.CellStyle.BackColor = Color.Gray;
            }
        }

        // Leaving a cell commits its edit, so the value is in the grid when the cards are saved.
        private void DGVCards_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            if (DGVCards.IsCurrentCellDirty)
            {
                DGVCards.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        // A right click selects the row under the mouse (unless it is already selected), so the row menu acts on it.
        private void DGVCards_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right && e.RowIndex > -1 && !DGVCards.Rows[e.RowIndex].Selected)
            {
                DGVCards.ClearSelection();
                DGVCards.Rows[e.RowIndex].Selected = true;
            }
        }

        private void DGVCards_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex > -1 && e.RowIndex < DGVCards.Rows.Count)
            {
                RowValidation(e.RowIndex);
            }
        }

        // Columns never sort (see MainForm_Load): row order is the card order.
        private void DGVCards_ColumnAdded(object sender, DataGridViewColumnEventArgs e)
        {
            e.Column.SortMode = DataGridViewColumnSortMode.NotSortable;
        }

        private void DGVCards_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            foreach (DataGridViewRow row in DGVCards.Rows)
            {
                UpdateCellsThatAreReadOnly(row.Index);
                UpdateMaxCellsThatAreReadonly(row.Index);
            }
        }

        private void DGVCards_MouseDown(object sender, MouseEventArgs e)
        {
            rowIndexFromMouseDown = DGVCards.HitTest(e.X, e.Y).RowIndex;
        }

        private void DGVCards_SelectionChanged(object sender, EventArgs e)
        {
            if (DGVCards.CurrentCell != null)
            {
                currentCell = DGVCards.CurrentCell;
                UpdateTypeDrawing(-1);
                UpdateStyleDrawing("", -1);
            }
        }

        private void DGVCards_UserAddedRow(object sender, DataGridViewRowEventArgs e)
        {
            changes = true;
            UpdateCellsThatAreReadOnly(e.Row.Index - 1);
            UpdateMaxCellsThatAreReadonly(e.Row.Index - 1);
        }
    }
}
