// Stand-in for Autodesk.Civil.DatabaseServices.Shape: a closed area of a subassembly bounded by its links,
// with its codes.
using System.Collections.Generic;

namespace Autodesk.Civil.DatabaseServices
{
    public class Shape
    {
        private readonly List<Link> links;

        internal Shape(int index, IEnumerable<Link> links) { Index = index; this.links = new List<Link>(links); }

        public int Index { get; internal set; }
        public IList<Link> Links => links.AsReadOnly();
        public CodeCollection Codes { get; } = new CodeCollection();
    }
}
