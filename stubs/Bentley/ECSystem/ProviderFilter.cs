// Stand-in for the host's filter of service providers (Bentley.ECSystem.ProviderFilter): a caller hands one along in a
// call's extended parameters to choose which registered plug-ins take part, and in what order.
using System.Collections.Generic;

namespace Bentley.ECSystem
{
    public abstract class ProviderFilter
    {
        public abstract ICollection<string> Filter(ICollection<string> pluginIDs);
    }
}
