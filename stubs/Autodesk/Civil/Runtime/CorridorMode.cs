// Stand-in for Autodesk.Civil.Runtime.CorridorMode: what the corridor engine is doing when it calls a
// subassembly (the runner in stubs/acad sets it: layout of an assembly, or a corridor processed along its baseline).
namespace Autodesk.Civil.Runtime
{
    public enum CorridorMode
    {
        Layout = 0,
        LogicalNamesAndParameters = 1,
        Calculation = 2,
        ProcessingBaseline = 3,
    }
}
