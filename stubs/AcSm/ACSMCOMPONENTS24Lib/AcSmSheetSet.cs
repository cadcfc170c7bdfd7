// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.AcSmSheetSet, compiled into the part that names
// the library (it implements the part's own IAcSmSheetSet declaration): the root component of a database.
using AcSmHost;

namespace ACSMCOMPONENTS24Lib
{
    public class AcSmSheetSet : AcSmContainerNode, IAcSmSheetSet
    {
        public AcSmSheetSet() : base(new SmNode("AcSmSheetSet")) { }
        internal AcSmSheetSet(SmNode node) : base(node) { }
    }
}
