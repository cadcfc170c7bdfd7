// Stand-in for the host's displayable element agenda (Bentley.DgnPlatformNET.ElementAgendaDisplayable): a list of
// elements drawn highlighted or not. The stand-in draws nothing; which elements are highlighted is kept here.
using System.Collections.Generic;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class ElementAgendaDisplayable : System.IDisposable
    {
        /// <summary>The elements drawn highlighted.</summary>
        internal static HashSet<ElementData> Highlighted { get; } = new HashSet<ElementData>();

        private readonly List<ElementData> elements = new List<ElementData>();

        public void Insert(Element element, bool atEnd)
        {
            if (atEnd)
                elements.Add(element.Data);
            else
                elements.Insert(0, element.Data);
        }

        public void Hilite()
        {
            elements.ForEach(e => Highlighted.Add(e));
        }

        public void ClearHilite()
        {
            elements.ForEach(e => Highlighted.Remove(e));
        }

        public void Dispose()
        {
            elements.Clear();
        }
    }
}
