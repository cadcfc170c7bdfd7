using Autodesk.AECC.Interop.UiPipe;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Interop;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace BelvaFen
{
    /// <summary>
    /// The Civil pipe-network COM objects of the active drawing.
    /// </summary>
    public class MyC3DUtilities
    {
        private const string AeccPipeAppProgId = "AeccXUiPipe.AeccPipeApplication.13.6";

        public AeccPipeDocument AeccPipeDoc
        {
            get
            {
                AcadDocument acadDoc = (AcadDocument)Application.DocumentManager.MdiActiveDocument.GetAcadDocument();
                AeccPipeApplication pipeApp = (AeccPipeApplication)acadDoc.Application.GetInterfaceObject(AeccPipeAppProgId);
                return pipeApp.ActiveDocument;
            }
        }
    }
}
