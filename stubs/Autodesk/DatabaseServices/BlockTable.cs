// Stand-in for Autodesk.AutoCAD.DatabaseServices.BlockTable: the drawing's table of block definitions, model
// space and paper space among them.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class BlockTable : SymbolTable
    {
        public static string ModelSpace => "*Model_Space";
        public static string PaperSpace => "*Paper_Space";
    }
}
