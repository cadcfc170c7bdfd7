// Stand-in for Autodesk.AECC.Interop.Pipe.AeccPartSizeFilters (Civil pipe-network COM interop): the part sizes of a
// part family (Item by index).
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AECC.Interop.Pipe
{
    public class AeccPartSizeFilters : IEnumerable
    {
        private readonly List<AeccPartSizeFilter> sizes;

        internal AeccPartSizeFilters(List<AeccPartSizeFilter> sizes) { this.sizes = sizes; }

        public int Count => sizes.Count;
        public AeccPartSizeFilter Item(int index) => sizes[index];
        public IEnumerator GetEnumerator() => sizes.GetEnumerator();
    }
}
