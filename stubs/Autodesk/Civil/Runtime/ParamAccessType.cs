// Stand-in for Autodesk.Civil.Runtime.ParamAccessType: whether a subassembly parameter is read, written or both.
namespace Autodesk.Civil.Runtime
{
    public enum ParamAccessType
    {
        Input = 0,
        Output = 1,
        InOut = 2,
    }
}
