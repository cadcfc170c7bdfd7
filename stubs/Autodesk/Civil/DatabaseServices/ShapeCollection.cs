// Stand-in for Autodesk.Civil.DatabaseServices.ShapeCollection: the shapes a subassembly makes at one station.
// A shape is given its links in order around the area; empty places of the array passed are skipped.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Civil.DatabaseServices
{
    public class ShapeCollection : IEnumerable<Shape>
    {
        private readonly List<Shape> items = new List<Shape>();

        public int Count => items.Count;
        public Shape this[int index] => items[index];

        public Shape Add(IEnumerable<Link> links, string code) => Add(links, new[] { code });

        public Shape Add(IEnumerable<Link> links, string[] codes)
        {
            var list = (links ?? Enumerable.Empty<Link>()).Where(l => l != null).ToList();
            if (list.Count == 0) throw new System.ArgumentException("A shape needs links.", nameof(links));
            var s = new Shape(items.Count, list);
            s.Codes.AddAll(codes);
            items.Add(s);
            return s;
        }

        public void Remove(int index)
        {
            items.RemoveAt(index);
            for (int i = 0; i < items.Count; i++) items[i].Index = i;
        }

        public IEnumerator<Shape> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
