using System.Drawing;
using System.Windows.Forms;

namespace APP.Landscape.Controls.DataGrid
{
    /// <summary>
    /// A grid column whose cells are edited with a drop-down list: ColumnComboBox, bound by the caller to the field's
    /// options, is shown over the cell being edited and its choice is written back to the cell.
    /// </summary>
    class DataGridComboBoxColumn : DataGridTextBoxColumn
    {
        public ComboBox ColumnComboBox;
        private CurrencyManager editSource;
        private int editRow;

        public DataGridComboBoxColumn()
        {
            ColumnComboBox = new ComboBox();
            ColumnComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            ColumnComboBox.Visible = false;
            ColumnComboBox.Leave += new System.EventHandler(ColumnComboBox_Leave);
            ColumnComboBox.SelectionChangeCommitted += new System.EventHandler(ColumnComboBox_Leave);
        }

        protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
        {
            base.Edit(source, rowNum, bounds, readOnly, instantText, cellIsVisible);
            if (readOnly || !cellIsVisible) return;
            editSource = source;
            editRow = rowNum;
            if (ColumnComboBox.Parent != TextBox.Parent)
            {
                TextBox.Parent.Controls.Add(ColumnComboBox);
            }
            TextBox.Visible = false;
            ColumnComboBox.Bounds = bounds;
            ColumnComboBox.Text = TextBox.Text;
            ColumnComboBox.Visible = true;
            ColumnComboBox.BringToFront();
            ColumnComboBox.Focus();
        }

        private void ColumnComboBox_Leave(object sender, System.EventArgs e)
        {
            if (editSource == null) return;
            SetColumnValueAtRow(editSource, editRow, ColumnComboBox.Text);
            editSource = null;
            ColumnComboBox.Visible = false;
            Invalidate();
        }
    }
}
