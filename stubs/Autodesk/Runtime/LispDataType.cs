// Stand-in for Autodesk.AutoCAD.Runtime.LispDataType: the type codes of values handed back to the
// scripting language (only the T atom is used).
namespace Autodesk.AutoCAD.Runtime
{
    public enum LispDataType
    {
        T_atom = 5021,
    }
}
