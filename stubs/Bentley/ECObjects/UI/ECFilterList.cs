// Stand-in for the host's list of property pane filters (Bentley.ECObjects.UI.ECFilterList).
using System.Collections.Generic;

namespace Bentley.ECObjects.UI
{
    public class ECFilterList : List<IECPresentationFilter>
    {
    }
}
