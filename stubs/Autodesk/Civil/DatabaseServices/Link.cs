// Stand-in for Autodesk.Civil.DatabaseServices.Link: a link joining points of a subassembly, with its codes.
using System.Collections.Generic;

namespace Autodesk.Civil.DatabaseServices
{
    public class Link
    {
        private readonly List<Point> points;

        internal Link(int index, IEnumerable<Point> points) { Index = index; this.points = new List<Point>(points); }

        public int Index { get; internal set; }
        public IList<Point> Points => points.AsReadOnly();
        public CodeCollection Codes { get; } = new CodeCollection();
    }
}
