// Stand-in for the host's UI selection manager (Bentley.EC.Controls.SelectionManager and SelectionInfo), for 019's
// navigator roots: the selection a selection control of the host's UI makes per event hub. The stand-in host has no
// such UI, so no hub holds a selection.
using Bentley.EC.AbstractUI;

namespace Bentley.EC.Controls
{
    public class SelectionInfo
    {
        public ISelectionControl SelectionControl { get; }
    }

    public class SelectionManager
    {
        private static readonly SelectionManager instance = new SelectionManager();

        public static SelectionManager Instance()
        {
            return instance;
        }

        /// <summary>The hub's selection; null when nothing is selected there (always, on the stand-in host).</summary>
        public SelectionInfo GetSelection(object eventHub)
        {
            return null;
        }

        public void ClearSelection(object eventHub)
        {
        }
    }
}
