using Autodesk.AutoCAD.Runtime;

namespace ObreRo.Forms
{
    /// <summary>
    /// Opens the ribbon tab editor in the host (nothing else in the tree opens it).
    /// </summary>
    public class RibbonTabEditorCommand
    {
        [CommandMethod("RibbonTabEditor")]
        public void RibbonTabEditor()
        {
            using (var ribbonTabEditorForm = new RibbonTabEditorForm())
            {
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(ribbonTabEditorForm);
            }
        }
    }
}
