// Stand-in for Autodesk.AECC.Interop.Pipe.AeccPartList (Civil pipe-network COM interop): a named part list and its
// part families (Item by index).
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AECC.Interop.Pipe
{
    public class AeccPartList : IEnumerable
    {
        private readonly List<AeccPartFamily> families;

        internal AeccPartList(string name, List<AeccPartFamily> families) { Name = name; this.families = families; }

        public string Name { get; }
        public int Count => families.Count;
        public AeccPartFamily Item(int index) => families[index];
        public IEnumerator GetEnumerator() => families.GetEnumerator();
    }
}
