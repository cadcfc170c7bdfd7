// Stand-in for Autodesk.Civil.Runtime.CorridorLayoutModeDisplay: how an assembly is shown in layout mode.
namespace Autodesk.Civil.Runtime
{
    public enum CorridorLayoutModeDisplay
    {
        Normal = 0,
        AssemblyLine = 1,
        IsArchitectural = 2,
    }
}
