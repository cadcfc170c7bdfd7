// Stand-in for Autodesk.AutoCAD.DatabaseServices.RegAppTable: the drawing's table of registered application names (needed before an application's extended data is set).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class RegAppTable : SymbolTable
    {
    }
}
