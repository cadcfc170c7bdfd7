/*
 * Static shortcuts to the active AutoCAD drawing, its editor and database, and the Civil 3D
 * document. Each property re-reads the document manager on every call, so none of them goes stale
 * when the user switches drawings.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.ApplicationServices;

using cApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace Common;

public static class Active
{
    public static Editor Editor => Document.Editor;

    /// <summary>
    /// Appends a newline so each message ends its own command-line line.
    /// </summary>
    public static void InfoMessage(string msg)
    {
        Editor.WriteMessage(msg + System.Environment.NewLine);
    }

    public static Document Document => cApp.DocumentManager.MdiActiveDocument;
    public static DocumentCollection DocumentManager => cApp.DocumentManager;
    public static Autodesk.AutoCAD.DatabaseServices.Database Database => Active.Document.Database;
    public static CivilDocument CivilDoc => CivilApplication.ActiveDocument;
    public static Autodesk.Civil.DatabaseServices.Styles.LabelStyleCollection NoteLabelStyles => CivilApplication.ActiveDocument.Styles.LabelStyles.GeneralNoteLabelStyles;
}
