// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.AcSmSubset, compiled into the part that names
// the library (it implements the part's own IAcSmSubset declaration).
using AcSmHost;

namespace ACSMCOMPONENTS24Lib
{
    public class AcSmSubset : AcSmContainerNode, IAcSmSubset
    {
        public AcSmSubset() : base(new SmNode("AcSmSubset")) { }
        internal AcSmSubset(SmNode node) : base(node) { }
    }
}
