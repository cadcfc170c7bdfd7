// Stand-in for Autodesk.AECC.Interop.UiLand.AeccDocument (Civil COM interop): the active drawing's COM document.
using Autodesk.AECC.Interop.Land;

namespace Autodesk.AECC.Interop.UiLand
{
    public class AeccDocument
    {
        public AeccDatabase Database { get; } = new AeccDatabase();
    }
}
