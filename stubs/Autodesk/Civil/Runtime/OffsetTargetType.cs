// Stand-in for Autodesk.Civil.Runtime.OffsetTargetType: the kind of target a logical name stands for, as the
// older subassemblies declare it (the same numbers as ParamLogicalNameType).
namespace Autodesk.Civil.Runtime
{
    public enum OffsetTargetType
    {
        Width = ParamLogicalNameType.OffsetTarget,
        Surface = ParamLogicalNameType.Surface,
    }
}
