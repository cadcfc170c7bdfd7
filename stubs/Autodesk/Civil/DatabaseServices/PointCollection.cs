// Stand-in for Autodesk.Civil.DatabaseServices.PointCollection: the points a subassembly makes at one station.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.Civil.DatabaseServices
{
    public class PointCollection : IEnumerable<Point>
    {
        private readonly List<Point> items = new List<Point>();

        public int Count => items.Count;
        public Point this[int index] => items[index];

        public Point Add(double offset, double elevation) => Add(offset, elevation, (string[])null);
        public Point Add(double offset, double elevation, string code) => Add(offset, elevation, new[] { code });

        public Point Add(double offset, double elevation, string[] codes)
        {
            var p = new Point(items.Count, offset, elevation);
            p.Codes.AddAll(codes);
            items.Add(p);
            return p;
        }

        public void Remove(int index)
        {
            items.RemoveAt(index);
            for (int i = 0; i < items.Count; i++) items[i].Index = i;
        }

        public IEnumerator<Point> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
