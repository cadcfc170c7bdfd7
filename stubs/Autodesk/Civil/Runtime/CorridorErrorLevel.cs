// Stand-in for Autodesk.Civil.Runtime.CorridorErrorLevel: how grave an error recorded on the corridor state is.
namespace Autodesk.Civil.Runtime
{
    public enum CorridorErrorLevel
    {
        Info = 0,
        Warning = 1,
        Error = 2,
    }
}
