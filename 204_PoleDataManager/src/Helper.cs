using System.Collections.Generic;
using System.Windows.Forms;

namespace PoleDataManager
{
    internal static class Helper
    {
        /// <summary>
        /// The grid's selected rows, last selected first (the grid keeps its selection newest first), so renumbering
        /// follows the order the user picked the rows in.
        /// </summary>
        internal static IEnumerable<DataGridViewRow> GetSelectedRows(this DataGridView source)
        {
            for (int i = source.SelectedRows.Count - 1; i >= 0; i--)
            {
                yield return source.SelectedRows[i];
            }
        }
    }
}
