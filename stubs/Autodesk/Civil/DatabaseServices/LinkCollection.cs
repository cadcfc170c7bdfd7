// Stand-in for Autodesk.Civil.DatabaseServices.LinkCollection: the links a subassembly makes at one station.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Civil.DatabaseServices
{
    public class LinkCollection : IEnumerable<Link>
    {
        private readonly List<Link> items = new List<Link>();

        public int Count => items.Count;
        public Link this[int index] => items[index];

        public Link Add(IPoint point1, IPoint point2) => Add(new[] { point1, point2 }, (string[])null);
        public Link Add(IPoint point1, IPoint point2, string code) => Add(new[] { point1, point2 }, new[] { code });
        public Link Add(IPoint point1, IPoint point2, string[] codes) => Add(new[] { point1, point2 }, codes);
        public Link Add(IPoint[] points, string code) => Add(points, new[] { code });

        /// <summary>A link through points of this subassembly (points made by its point collection).</summary>
        public Link Add(IPoint[] points, string[] codes)
        {
            if (points == null || points.Length < 2 || points.Any(p => !(p is Point)))
                throw new System.ArgumentException("A link needs two or more points of the subassembly.", nameof(points));
            var l = new Link(items.Count, points.Cast<Point>());
            l.Codes.AddAll(codes);
            items.Add(l);
            return l;
        }

        public void Remove(int index)
        {
            items.RemoveAt(index);
            for (int i = 0; i < items.Count; i++) items[i].Index = i;
        }

        public IEnumerator<Link> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
