// Stand-in for Autodesk.AutoCAD.DatabaseServices.LinetypeTable: the drawing's table of line types.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LinetypeTable : SymbolTable
    {
    }
}
