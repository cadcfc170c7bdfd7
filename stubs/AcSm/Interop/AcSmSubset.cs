// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.AcSmSubset, compiled into the part (215, under Autodesk.AutoCAD.Interop) that names
// the library .
using AcSmHost;

namespace Autodesk.AutoCAD.Interop
{
    public class AcSmSubset : AcSmContainerNode, IAcSmSubset
    {
        public AcSmSubset() : base(new SmNode("AcSmSubset")) { }
        internal AcSmSubset(SmNode node) : base(node) { }
    }
}
