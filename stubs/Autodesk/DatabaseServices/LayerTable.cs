// Stand-in for Autodesk.AutoCAD.DatabaseServices.LayerTable: the drawing's table of layers.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayerTable : SymbolTable
    {
    }
}
