// Stand-in for Autodesk.AECC.Interop.UiPipe.AeccPipeApplication (Civil pipe-network COM interop), which the host hands
// out through AcadApplication.GetInterfaceObject("AeccXUiPipe.AeccPipeApplication.<version>"). ActiveDocument is
// the active drawing's.
using System.Runtime.InteropServices;

namespace Autodesk.AECC.Interop.UiPipe
{
    [ProgId("AeccXUiPipe.AeccPipeApplication.13.6")]
    public class AeccPipeApplication
    {
        public AeccPipeDocument ActiveDocument =>
            new AeccPipeDocument(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database);
    }
}
