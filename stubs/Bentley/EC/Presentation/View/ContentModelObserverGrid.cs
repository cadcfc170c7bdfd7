// Stand-in for the host's grid view of a content model (Bentley.EC.Presentation.View.ContentModelObserverGrid): fills an
// EC grid control with one column a visible field of the model's content group (name, label, width, read-only) and
// one row an instance (the cell text is the value's string; the row's Tag is its instance); text typed into a cell is
// written to the instance's value (converted to the type of the value it replaces). The sort order arranges the rows;
// a renamed column keeps its field; ColumnLayoutChanged follows column width and order changes.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Bentley.EC.Controls;
using Bentley.ECObjects.Instance;

namespace Bentley.EC.Presentation.View
{
    public class ContentModelObserverGrid : IDisposable
    {
        private readonly ContentModelAdapter adapter;
        private readonly ECGridControl grid;
        private IList<SortField> sortOrder = new List<SortField>();
        private bool loading;

        public ContentModelObserverGrid(ContentModelAdapter adapter, ECGridControl grid, string[] fileFilter)
        {
            this.adapter = adapter;
            this.grid = grid;
            grid.Grid.CellEndEdit += OnCellEndEdit;
            grid.Grid.ColumnWidthChanged += (s, e) => OnColumnLayoutChanged();
            grid.Grid.ColumnDisplayIndexChanged += (s, e) => OnColumnLayoutChanged();
            ReloadModel();
        }

        public event EventHandler ColumnLayoutChanged;

        public ECGridControl Grid
        {
            get { return grid; }
        }

        public ContentModelAdapter Adapter
        {
            get { return adapter; }
        }

        /// <summary>The order of the rows: the first field decides, ascending or descending.</summary>
        public IList<SortField> SortOrder
        {
            get { return sortOrder; }
            set
            {
                sortOrder = value ?? new List<SortField>();
                ReloadModel();
            }
        }

        /// <summary>The indices of the selected rows.</summary>
        public IList<int> SelectedIndices
        {
            get
            {
                return grid.Grid.SelectedRows.Cast<DataGridViewRow>().Select(row => row.Index)
                    .Concat(grid.Grid.SelectedCells.Cast<DataGridViewCell>().Select(cell => cell.RowIndex)).Distinct().OrderBy(i => i).ToList();
            }
        }

        public int SelectedIndicesCount
        {
            get { return SelectedIndices.Count; }
        }

        /// <summary>The instance shown in the row; null outside the rows.</summary>
        public IECInstance GetHeavyweightInstanceFromRowIndex(int rowIndex)
        {
            if (rowIndex < 0 || rowIndex >= grid.Grid.Rows.Count)
                return null;
            return grid.Grid.Rows[rowIndex].Tag as IECInstance;
        }

        /// <summary>Builds the columns and rows again from the model.</summary>
        public void ReloadModel()
        {
            loading = true;
            try
            {
                DataGridView view = grid.Grid;
                view.Rows.Clear();
                view.Columns.Clear();
                List<FieldDisplayInfo> fields = VisibleFields();
                foreach (FieldDisplayInfo field in fields)
                {
                    int column = view.Columns.Add(field.Name, field.Label);
                    view.Columns[column].Width = field.Width;
                    view.Columns[column].ReadOnly = field.ReadOnly;
                    view.Columns[column].Tag = field;
                }
                List<int> order = Enumerable.Range(0, adapter.Rows.Count).ToList();
                SortField sort = sortOrder.FirstOrDefault();
                FieldDisplayInfo sortField = sort == null ? null : fields.FirstOrDefault(f => f.Name == sort.Name);
                if (sortField != null)
                {
                    order = order.OrderBy(r => Text(adapter.GetCell(r, sortField)), StringComparer.CurrentCulture).ToList();
                    if (!sort.SortAscending)
                        order.Reverse();
                }
                foreach (int r in order)
                {
                    int row = view.Rows.Add(fields.Select(f => (object)Text(adapter.GetCell(r, f))).ToArray());
                    view.Rows[row].Tag = adapter.Rows[r];
                }
            }
            finally
            {
                loading = false;
            }
        }

        public virtual void RenameColumn(string oldColumnName, string newColumnName)
        {
            DataGridViewColumn column = grid.Grid.Columns[oldColumnName];
            if (column != null)
                column.Name = newColumnName;
        }

        /// <summary>Starts editing the current cell.</summary>
        public virtual void OnEditSelectedCells()
        {
            if (grid.Grid.CurrentCell != null && !grid.Grid.CurrentCell.ReadOnly)
                grid.Grid.BeginEdit(true);
        }

        public void Dispose()
        {
            grid.Grid.CellEndEdit -= OnCellEndEdit;
        }

        private List<FieldDisplayInfo> VisibleFields()
        {
            return adapter.ContentGroup == null || adapter.ContentGroup.FieldDisplayInfos == null
                ? new List<FieldDisplayInfo>()
                : adapter.ContentGroup.FieldDisplayInfos.Where(f => f.Visible).ToList();
        }

        private void OnColumnLayoutChanged()
        {
            if (loading)
                return;
            foreach (DataGridViewColumn column in grid.Grid.Columns)
            {
                FieldDisplayInfo field = column.Tag as FieldDisplayInfo;
                if (field != null)
                    field.Width = column.Width;
            }
            ColumnLayoutChanged?.Invoke(this, EventArgs.Empty);
        }

        private void OnCellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (loading || e.RowIndex < 0 || e.ColumnIndex < 0)
                return;
            FieldDisplayInfo field = grid.Grid.Columns[e.ColumnIndex].Tag as FieldDisplayInfo;
            IECInstance instance = GetHeavyweightInstanceFromRowIndex(e.RowIndex);
            if (field == null || instance == null)
                return;
            int row = adapter.Rows.IndexOf(instance);
            IECPropertyValue value = adapter.GetCell(row, field);
            if (value == null)
                return;
            object text = grid.Grid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
            object old = value.IsNull ? null : value.NativeValue;
            value.NativeValue = old == null || text == null ? text : Convert.ChangeType(text, old.GetType(), System.Globalization.CultureInfo.CurrentCulture);
        }

        private static string Text(IECPropertyValue value)
        {
            return value == null || value.IsNull ? string.Empty : value.StringValue;
        }
    }
}
