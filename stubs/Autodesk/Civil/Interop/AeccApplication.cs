// Stand-in for Autodesk.AECC.Interop.UiLand.AeccApplication (Civil COM interop), which the host hands out through
// AcadApplication.GetInterfaceObject("AeccXUiLand.AeccApplication.<version>"). ActiveDocument is the active drawing's.
using System.Runtime.InteropServices;

namespace Autodesk.AECC.Interop.UiLand
{
    [ProgId("AeccXUiLand.AeccApplication.13.6")]
    public class AeccApplication
    {
        public AeccDocument ActiveDocument { get; } = new AeccDocument();
    }
}
