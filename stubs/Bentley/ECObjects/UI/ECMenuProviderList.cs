// Stand-in for the host's list of property pane context menu providers (Bentley.ECObjects.UI.ECMenuProviderList).
using System.Collections.Generic;

namespace Bentley.ECObjects.UI
{
    public class ECMenuProviderList : List<IECContextMenuProvider>
    {
    }
}
