using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using Common;
using SignsCommon;

namespace APP.PeltelinSigns
{
    /// <summary>
    /// The drawing checks and repairs behind WindowCleanUp (written from the
    /// window's calls): note label styles no label uses, signs with more than one label, labels whose sign is gone,
    /// assemblies whose alignment is gone; each issue can be removed or shown (zoomed to and highlighted).
    /// </summary>
    internal class CleanUp
    {
        private static List<ObjectId> NoteLabels()
        {
            var labels = new List<ObjectId>();
            Database db = Active.Database;
            using (Transaction tr = db.TransactionManager.StartOpenCloseTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                foreach (ObjectId id in ms)
                {
                    if (!id.IsErased && tr.GetObject(id, OpenMode.ForRead) is NoteLabel) labels.Add(id);
                }
            }
            return labels;
        }

        /// <summary>The names of the note label styles no note label uses.</summary>
        internal List<string> GetUnusedLabelStyles()
        {
            var names = new List<string>();
            using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
            {
                var used = new HashSet<ObjectId>(NoteLabels().Select(id => ((NoteLabel)tr.GetObject(id, OpenMode.ForRead)).StyleId));
                foreach (ObjectId styleId in Active.NoteLabelStyles)
                {
                    if (!used.Contains(styleId)) names.Add(((LabelStyle)tr.GetObject(styleId, OpenMode.ForRead)).Name);
                }
            }
            return names;
        }

        internal void RemoveUnusedLabelStyle(string styleName)
        {
            var styles = Active.NoteLabelStyles;
            if (!styles.Contains(styleName)) return;
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                tr.GetObject(styles[styleName], OpenMode.ForWrite).Erase();
                tr.Commit();
            }
        }

        /// <summary>The signs that have more than one label.</summary>
        internal List<ObjectId> GetSameSignLabels() =>
            NoteLabels().Select(PeltelinSigns.GetLabelSign).Where(id => !id.IsNull)
                .GroupBy(id => id).Where(g => g.Count() > 1).Select(g => g.Key).ToList();

        /// <summary>The sign labels whose sign is no longer in the drawing.</summary>
        internal List<ObjectId> GetOrphanedLabels() =>
            NoteLabels().Where(id => (PeltelinSigns.ContainsXrecord(id, "Sign") || PeltelinSigns.ContainsXrecord(id, "SignXref"))
                                  && PeltelinSigns.GetLabelSign(id).IsNull
                                  && !PeltelinSigns.ContainsXrecord(id, "SignXref")).ToList();

        /// <summary>The assemblies whose signs name an alignment that is no longer in the drawing.</summary>
        internal List<string> GetMissingAlignment()
        {
            var names = new List<string>();
            foreach (ObjectId id in PeltelinSigns.GetIds("INSERT"))
            {
                if (!PeltelinSigns.ContainsXrecord(id, "Alignment") || !PeltelinSigns.GetAssemblyName(id, out string name)) continue;
                if (string.IsNullOrEmpty(PeltelinSigns.GetAlignmentNameFromSign(id)) && !names.Contains(name)) names.Add(name);
            }
            return names;
        }

        internal void RemoveSignLabels(ObjectId signId) => pnlLabelCommands.RemoveLabels(PeltelinSigns.GetLabels(signId));

        internal void RemoveLabel(ObjectId labelId) => pnlLabelCommands.RemoveLabels(new List<ObjectId> { labelId });

        /// <summary>Erases the assembly's panels and post (with their labels and connectors).</summary>
        internal void RemoveAssembly(string assemblyName)
        {
            PlacementGuide.RemoveAssemblyPanels(assemblyName);
            PlacementGuide.RemoveAssemblyPosts(assemblyName);
        }

        internal void ViewAssembly(string assemblyName) => FocusAssembly(assemblyName);

        internal void FocusAssembly(string assemblyName) => ZoomAndHighlight.ZoomAndHighlightAssembly(assemblyName);

        internal void FocusSignLabels(ObjectId signId)
        {
            if (PeltelinSigns.GetAssemblyName(signId, out string assemblyName)) FocusAssembly(assemblyName);
        }

        internal void FocusLabel(ObjectId labelId)
        {
            ZoomAndHighlight.ClearHighlights();
            using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
            {
                ((Autodesk.AutoCAD.DatabaseServices.Entity)tr.GetObject(labelId, OpenMode.ForRead)).Highlight();
            }
        }
    }
}
