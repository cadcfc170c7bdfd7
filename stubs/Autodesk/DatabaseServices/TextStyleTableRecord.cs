// Stand-in for Autodesk.AutoCAD.DatabaseServices.TextStyleTableRecord: a named text style with its font file
// and height.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class TextStyleTableRecord : SymbolTableRecord
    {
        private string fileName = "";
        private double textSize;

        public string FileName { get => fileName; set { RecordChange(); fileName = value; } }
        /// <summary>Annotative state (kept on the object, see DBObject.Annotative).</summary>
        [AutodeskHost.HostTransient]
        public new AnnotativeStates Annotative { get => base.Annotative; set => base.Annotative = value; }
        public double TextSize { get => textSize; set { RecordChange(); textSize = value; } }
    }
}
