// Stand-in for Autodesk.AutoCAD.DatabaseServices.LinetypeTableRecord: a named line type (its pattern is not drawn).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LinetypeTableRecord : SymbolTableRecord
    {
        private string asciiDescription = "";
        public string AsciiDescription { get => asciiDescription; set { RecordChange(); asciiDescription = value; } }
        [AutodeskHost.HostTransient]
        public string Comments { get => asciiDescription; set => AsciiDescription = value; }
    }
}
