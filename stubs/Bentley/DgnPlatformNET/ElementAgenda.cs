// Stand-in for the host's element agenda (Bentley.DgnPlatformNET.ElementAgenda): the elements an element-set tool
// works on, in order.
using System.Collections.Generic;
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.DgnPlatformNET
{
    public class ElementAgenda
    {
        private readonly List<Element> elements = new List<Element>();

        public uint GetCount()
        {
            return (uint)elements.Count;
        }

        public void Insert(Element element, bool atEnd)
        {
            if (atEnd)
                elements.Add(element);
            else
                elements.Insert(0, element);
        }

        public Element GetEntry(uint index)
        {
            return elements[(int)index];
        }

        public void Empty()
        {
            elements.Clear();
        }
    }
}
