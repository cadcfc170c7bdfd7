/*
 * Extends a categorized control collection so that reloading its properties also makes the linked
 * grid editor reload its grid items.
 */
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;
using Bentley.ECObjects;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.UI.Controls
{
    internal class ECGridCategorizedECControlCollection : CatagorisedECControlCollection
    {
        private ECGridPropertyEditor m_ecGridEditor;

        internal ECGridCategorizedECControlCollection(ECGridPropertyEditor ecGridEditor, IECPresentationFilter filter)
            : base(filter, null)
        {
            m_ecGridEditor = ecGridEditor;
        }

        public override void ReloadProperties()
        {
            base.ReloadProperties();
            // Runs only after the base reload has finished, so the grid refresh always follows it.
            m_ecGridEditor.ReloadGridItems(true);
        }
    }
}
