// Stand-in for Autodesk.Civil.ApplicationServices.CivilDocument: the civil side of a drawing (its settings).
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.Settings;

namespace Autodesk.Civil.ApplicationServices
{
    public sealed class CivilDocument
    {
        private CivilDocument(Database db) { Settings = new SettingsRoot(db); database = db; }

        public SettingsRoot Settings { get; }

        /// <summary>The drawing's styles (its label styles are kept in its named objects dictionary).</summary>
        public Autodesk.Civil.DatabaseServices.Styles.StylesRoot Styles => new Autodesk.Civil.DatabaseServices.Styles.StylesRoot(database);

        private Database database;
        /// <summary>The alignments of the drawing (model space).</summary>
        public ObjectIdCollection GetAlignmentIds()
        {
            var ids = new ObjectIdCollection();
            var ms = SymbolUtilityServices.GetBlockModelSpaceId(database).Target as BlockTableRecord;
            if (ms != null) foreach (ObjectId id in ms) if (id.Target is Autodesk.Civil.DatabaseServices.Alignment && !id.IsErased) ids.Add(id);
            return ids;
        }

        /// <summary>The view frame groups of the drawing (model space).</summary>
        public ObjectIdCollection GetViewFrameGroupIds()
        {
            var ids = new ObjectIdCollection();
            var ms = SymbolUtilityServices.GetBlockModelSpaceId(database).Target as BlockTableRecord;
            if (ms != null) foreach (ObjectId id in ms) if (id.Target is Autodesk.Civil.DatabaseServices.ViewFrameGroup && !id.IsErased) ids.Add(id);
            return ids;
        }

        /// <summary>The subassemblies of the drawing.</summary>
        public Autodesk.Civil.DatabaseServices.SubassemblyCollection SubassemblyCollection => new Autodesk.Civil.DatabaseServices.SubassemblyCollection(database);

        public static CivilDocument GetCivilDocument(Database db) => new CivilDocument(db);

        /// <summary>The corridor state of the subassembly step now running (set by the runner); null outside one.</summary>
        public Autodesk.Civil.Runtime.CorridorState CorridorState => AutodeskHost.CorridorHost.Current;
    }
}
