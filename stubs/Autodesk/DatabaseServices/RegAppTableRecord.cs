// Stand-in for Autodesk.AutoCAD.DatabaseServices.RegAppTableRecord: a registered application name.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class RegAppTableRecord : SymbolTableRecord
    {
    }
}
