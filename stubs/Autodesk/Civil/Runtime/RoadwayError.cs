// Stand-in for Autodesk.Civil.Runtime.RoadwayError: the older name of the corridor error numbers a subassembly
// records (its members record as the CorridorError of the same meaning).
namespace Autodesk.Civil.Runtime
{
    public enum RoadwayError
    {
        SubassemblyWarning = CorridorError.Warning,
    }
}
