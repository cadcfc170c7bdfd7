// Stand-in for the host's displayable element agenda (Bentley.DgnPlatformNET.ElementAgendaDisplayable): a list of
// elements drawn highlighted or not, an element agenda (197_PavementMarkingTool fills it as one). The stand-in draws
// nothing; which elements are highlighted is kept here.
using System.Collections.Generic;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class ElementAgendaDisplayable : ElementAgenda, System.IDisposable
    {
        /// <summary>The elements drawn highlighted.</summary>
        internal static HashSet<ElementData> Highlighted { get; } = new HashSet<ElementData>();

        private IEnumerable<ElementData> Entries()
        {
            for (uint i = 0; i < GetCount(); i++)
                yield return GetEntry(i).Data;
        }

        public void Hilite()
        {
            foreach (ElementData e in Entries())
                Highlighted.Add(e);
        }

        public void ClearHilite()
        {
            foreach (ElementData e in Entries())
                Highlighted.Remove(e);
        }

        public void Dispose()
        {
            Empty();
        }
    }
}
