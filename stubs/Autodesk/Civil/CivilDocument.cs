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
    }
}
