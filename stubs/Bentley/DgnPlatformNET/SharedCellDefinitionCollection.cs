// Stand-in for the host's shared cell definitions of a file (Bentley.DgnPlatformNET.SharedCellDefinitionCollection):
// one for each cell name placed as a shared cell in any of its models.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class SharedCellDefinitionCollection : IEnumerable<SharedCellDefinitionElement>
    {
        private readonly List<SharedCellDefinitionElement> definitions;

        internal SharedCellDefinitionCollection(DesignData design)
        {
            definitions = design.Models.SelectMany(m => m.Elements).Where(e => e.Type == "Cell" && e.Values.ContainsKey("shared"))
                .Select(e => e.Values["name"]).Distinct(System.StringComparer.OrdinalIgnoreCase).Select(n => new SharedCellDefinitionElement(n)).ToList();
        }

        public IEnumerator<SharedCellDefinitionElement> GetEnumerator() { return definitions.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
