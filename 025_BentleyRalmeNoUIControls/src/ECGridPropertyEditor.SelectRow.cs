using System.Windows.Forms;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.UI.Controls
    {
    public partial class ECGridPropertyEditor
        {
        /// <summary>
        /// Selects the row in the EC grid (an index past the rows selects nothing). Unless only the grid is asked for,
        /// the property pane then shows the row's instance and the controller is told of the selection; a reload that
        /// the pane itself started passes gridOnly, so the pane is not reloaded again.
        /// </summary>
        private void SelectRow (int index, bool gridOnly)
            {
            if (m_ecGrid == null || index < 0 || index >= m_ecGrid.Grid.Rows.Count)
                return;

            bool skipEvents = m_skipEvents;
            m_skipEvents = true;
            try
                {
                DataGridViewRow row = m_ecGrid.Grid.Rows[index];
                row.Selected = true;
                if (row.Cells.Count > 0 && m_ecGrid.Grid.CurrentCell == null)
                    m_ecGrid.Grid.CurrentCell = row.Cells[0];
                }
            finally
                {
                m_skipEvents = skipEvents;
                }

            if (gridOnly)
                return;

            IECInstance instance = m_observer == null ? null : m_observer.GetHeavyweightInstanceFromRowIndex (index);
            if (m_propGrid != null && instance != null)
                m_propGrid.ShowECInstance (instance);
            OnRowSelected (index);
            }
        }
    }
