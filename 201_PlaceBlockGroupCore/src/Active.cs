/*
 * Gives short static access to the active AutoCAD document, its editor, its database, its COM
 * document and the active Civil 3D document. Every property is re-evaluated on each access, so
 * values follow the current document. When no document is active, MdiActiveDocument is null and
 * members built on it throw NullReferenceException.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Interop;
using Autodesk.Civil.ApplicationServices;
using C = Autodesk.Civil;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Environment = System.Environment;

namespace PlaceBlockGroupCore
{
    public static class Active
    {
        public static Editor Editor => Document.Editor;

        /// <summary>
        /// Appends a newline so each message ends on its own line in the command line.
        /// </summary>
        public static void InfoMessage(string msg)
        {
            Editor.WriteMessage(msg + Environment.NewLine);
        }

        public static Document Document => Application.DocumentManager.MdiActiveDocument;

        public static DocumentCollection DocumentManager => Application.DocumentManager;

        public static Database Database => Document.Database;

        public static AcadDocument AcadDocument =>
            (AcadDocument)Autodesk.AutoCAD.ApplicationServices.DocumentExtension.GetAcadDocument(Document);

        public static CivilDocument CivilDoc => CivilApplication.ActiveDocument;

        public static C.DatabaseServices.Styles.LabelStyleCollection NoteLabelStyles => CivilDoc.Styles.LabelStyles.GeneralNoteLabelStyles;

    }
}
