// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.AcSmSheetSet, compiled into the part (215, under Autodesk.AutoCAD.Interop) that names
// the library : the root component of a database.
using AcSmHost;

namespace Autodesk.AutoCAD.Interop
{
    public class AcSmSheetSet : AcSmContainerNode, IAcSmSheetSet
    {
        public AcSmSheetSet() : base(new SmNode("AcSmSheetSet")) { }
        internal AcSmSheetSet(SmNode node) : base(node) { }
    }
}
