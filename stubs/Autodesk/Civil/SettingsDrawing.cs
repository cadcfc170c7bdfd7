// Stand-in for Autodesk.Civil.Settings.SettingsDrawing: the drawing settings (units and zone among them).
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.Settings
{
    public sealed class SettingsDrawing
    {
        internal SettingsDrawing(Database db) { UnitZoneSettings = new SettingsUnitZone(db); AmbientSettings = new SettingsAmbient(db); }
        public SettingsAmbient AmbientSettings { get; }
        public SettingsUnitZone UnitZoneSettings { get; }
    }
}
