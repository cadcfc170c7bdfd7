// Stand-in for the host's expression builder cards (Bentley.UI.WpfComponents.ExpressionBuilderCardManager), for 019's
// symbol providers: the names of the symbol sets shown as identity entries.
using System.Collections.Generic;

namespace Bentley.UI.WpfComponents
{
    public static class ExpressionBuilderCardManager
    {
        public static List<string> IdentityEntries { get; } = new List<string>();
    }
}
