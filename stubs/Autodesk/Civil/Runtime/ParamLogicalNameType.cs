// Stand-in for Autodesk.Civil.Runtime.ParamLogicalNameType: the kind of target a logical name (declared as a
// long parameter in a subassembly's logical-name step) stands for.
namespace Autodesk.Civil.Runtime
{
    public enum ParamLogicalNameType
    {
        None = 0,
        OffsetTarget = 1,
        ElevationTarget = 2,
        Surface = 3,
    }
}
