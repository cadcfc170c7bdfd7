// Stand-in for the host's UI selection manager (Bentley.EC.Controls.SelectionManager and SelectionInfo), for 019's
// navigator roots: the current selection (a selection control) kept per event hub.
using System.Collections.Generic;
using Bentley.EC.AbstractUI;

namespace Bentley.EC.Controls
{
    public class SelectionInfo
    {
        public SelectionInfo(ISelectionControl selectionControl)
        {
            SelectionControl = selectionControl;
        }

        public ISelectionControl SelectionControl { get; }
    }

    public class SelectionManager
    {
        private static readonly SelectionManager instance = new SelectionManager();
        private readonly Dictionary<object, SelectionInfo> selections = new Dictionary<object, SelectionInfo>();

        public static SelectionManager Instance()
        {
            return instance;
        }

        /// <summary>The hub's selection; null when nothing is selected there.</summary>
        public SelectionInfo GetSelection(object eventHub)
        {
            SelectionInfo info;
            return selections.TryGetValue(eventHub, out info) ? info : null;
        }

        public void SetSelection(object eventHub, SelectionInfo selection)
        {
            selections[eventHub] = selection;
        }

        public void ClearSelection(object eventHub)
        {
            selections.Remove(eventHub);
        }
    }
}
