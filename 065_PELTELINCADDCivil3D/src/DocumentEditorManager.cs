namespace PELTELIN.CADD.Civil3D
{
    using System;
    using System.Runtime.InteropServices;
    using Autodesk.AutoCAD.ApplicationServices;
    using Autodesk.AutoCAD.EditorInput;

    /// <summary>
    /// Writes progress messages to the command line of the active drawing; with pause, waits for the user to
    /// answer before going on. Without an active drawing the message is dropped.
    /// </summary>
    [Guid("5C0B7A34-2E8D-4B61-9F3A-7D21C6E4A9B8")]
    [ClassInterface(ClassInterfaceType.None)]
    public class DocumentEditorManager : IDocumentEditorManager
    {
        public void WriteToDocumentEditorWindow(string messageStr, bool pause)
        {
            Document document = Application.DocumentManager.MdiActiveDocument;
            if (document == null)
                return;

            Editor editor = document.Editor;
            editor.WriteMessage("\n" + messageStr);
            if (pause)
                editor.GetString("\nPress Enter to continue...");
        }
    }
}
