// Stand-in for the host's abstract-UI selection control (Bentley.EC.AbstractUI), for 019's navigator roots: the display
// items it has selected.
using System.Collections.Generic;

namespace Bentley.EC.AbstractUI
{
    public interface ISelectionControl
    {
        IEnumerable<AUIDisplayItem> SelectedDisplayItems { get; }
    }
}
