// Stand-in for the host's COM element enumerator (Bentley.Interop.MicroStationDGN.ElementEnumerator): steps through the
// elements a model scan found.
using System.Collections.Generic;

namespace Bentley.Interop.MicroStationDGN
{
    public class ElementEnumerator
    {
        private readonly List<_Element> elements;
        private int index = -1;

        internal ElementEnumerator(List<_Element> elements)
        {
            this.elements = elements;
        }

        public _Element Current
        {
            get { return elements[index]; }
        }

        public bool MoveNext()
        {
            return ++index < elements.Count;
        }

        public void Reset()
        {
            index = -1;
        }
    }
}
