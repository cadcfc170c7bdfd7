// Stand-in for the host's list of collected context menu entries (Bentley.ECObjects.UI.ContextMenuEntryArray).
using System.Collections.Generic;

namespace Bentley.ECObjects.UI
{
    public class ContextMenuEntryArray : List<IECContextMenuEntry>
    {
    }
}
