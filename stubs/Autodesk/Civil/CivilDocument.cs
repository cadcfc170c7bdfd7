// Stand-in for Autodesk.Civil.ApplicationServices.CivilDocument: the civil side of a drawing (its settings).
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.Settings;

namespace Autodesk.Civil.ApplicationServices
{
    public sealed class CivilDocument
    {
        private CivilDocument(Database db) { Settings = new SettingsRoot(db); }

        public SettingsRoot Settings { get; }

        public static CivilDocument GetCivilDocument(Database db) => new CivilDocument(db);

        /// <summary>The corridor state of the subassembly step now running (set by the runner); null outside one.</summary>
        public Autodesk.Civil.Runtime.CorridorState CorridorState => AutodeskHost.CorridorHost.Current;
    }
}
