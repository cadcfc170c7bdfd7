// Stand-in for the host's COM element enumerator (Bentley.Interop.MicroStationDGN.ElementEnumerator): steps through the
// elements a model scan found.
using System.Collections.Generic;

namespace Bentley.Interop.MicroStationDGN
{
    public class ElementEnumerator : global::MicroStationDGN.ElementEnumerator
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

        global::MicroStationDGN.Element global::MicroStationDGN.ElementEnumerator.Current
        {
            get { return (global::MicroStationDGN.Element)Current; }
        }

        public bool MoveNext()
        {
            return ++index < elements.Count;
        }

        /// <summary>The elements left to step through (all of them before the first MoveNext).</summary>
        internal Element[] BuildArrayFromContents()
        {
            List<Element> rest = new List<Element>();
            for (int i = index < 0 ? 0 : index; i < elements.Count; i++)
                rest.Add((Element)elements[i]);
            return rest.ToArray();
        }

        public void Reset()
        {
            index = -1;
        }
    }
}
