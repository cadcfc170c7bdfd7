/*
 * Static shortcuts matching Common.Active, in this namespace, and each property re-reads the
 * document manager on every call. Editor and Database go through the active AutoCAD document;
 * CivilDoc and NoteLabelStyles go through the active Civil 3D document.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices.Styles;

using cApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace PavementMarkingToolsCore;

public static class Active
{
    public static Editor Editor => Document.Editor;
    /// <summary>
    /// Newline appended so each message ends its own command-line line.
    /// </summary>
    public static void InfoMessage(string msg)
    {
        Editor.WriteMessage(msg + System.Environment.NewLine);
    }

    public static Document Document => cApp.DocumentManager.MdiActiveDocument;
    public static DocumentCollection DocumentManager => cApp.DocumentManager;
    public static Autodesk.AutoCAD.DatabaseServices.Database Database => Active.Document.Database;
    public static CivilDocument CivilDoc => CivilApplication.ActiveDocument;
    public static LabelStyleCollection NoteLabelStyles => CivilApplication.ActiveDocument.Styles.LabelStyles.GeneralNoteLabelStyles;
}
