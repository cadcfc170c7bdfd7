// Stand-in for Autodesk.AutoCAD.DatabaseServices.TextStyleTable: the drawing's table of text styles.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class TextStyleTable : SymbolTable
    {
    }
}
