// Stand-in for Autodesk.AutoCAD.DatabaseServices.SymbolTableRecord: a named record of a symbol table.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class SymbolTableRecord : DBObject
    {
        private string name = "";

        public string Name { get => name; set { RecordChange(); name = value; } }

        /// <summary>Records of an attached drawing are named "xref|name".</summary>
        public bool IsDependent => name.Contains("|");
        public bool IsResolved => true;
    }
}
