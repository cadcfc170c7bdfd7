// Plumbing of the Autodesk host stand-in (no host API): the corridor state of the subassembly step running now,
// which the runner (stubs/acad SUBASSEMBLY) sets and CivilDocument.CorridorState hands to the subassembly.
namespace AutodeskHost
{
    public static class CorridorHost
    {
        public static Autodesk.Civil.Runtime.CorridorState Current { get; set; }
    }
}
