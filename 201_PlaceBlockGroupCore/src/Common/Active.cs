/*
 * Static shortcuts to the active AutoCAD document and its Civil 3D counterpart. Each property is
 * read again from the document manager on every access, so results follow whichever drawing is
 * active at that moment, and nothing is cached.
 */
using System;
using AD = Autodesk.AutoCAD;
using ADDS = Autodesk.AutoCAD.DatabaseServices;
using D = Autodesk.AutoCAD.DatabaseServices;
using GI = Autodesk.AutoCAD.Interop;
using CV = Autodesk.Civil.ApplicationServices;


namespace Common
{
    public static class Active
    {
        public static AD.EditorInput.Editor Editor => Document.Editor;
        /// <summary>
        /// Appends a newline after the text, so each message lands on its own command-line row.
        /// </summary>
        public static void InfoMessage(string msg) => Editor.WriteMessage(msg + Environment.NewLine);
        /// <summary>
        /// Null when no document is open; Editor, Database, InfoMessage and AcadDocument all go
        /// through this property and throw a NullReferenceException in that case.
        /// </summary>
        public static Autodesk.AutoCAD.ApplicationServices.Document Document => AD.ApplicationServices.Application.DocumentManager.MdiActiveDocument;
        public static AD.ApplicationServices.DocumentCollection DocumentManager => AD.ApplicationServices.Application.DocumentManager;
        public static ADDS.Database Database => Document.Database;
        public static GI.AcadDocument AcadDocument => (GI.AcadDocument)AD.ApplicationServices.DocumentExtension.GetAcadDocument(Document);
        public static CV.CivilDocument CivilDoc => CV.CivilApplication.ActiveDocument;
        public static Autodesk.Civil.DatabaseServices.Styles.LabelStyleCollection NoteLabelStyles => CV.CivilApplication.ActiveDocument.Styles.LabelStyles.GeneralNoteLabelStyles;
    }
}
