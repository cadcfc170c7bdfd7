// Stand-in for Autodesk.Civil.Settings.SettingsRoot: a drawing's civil settings.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.Settings
{
    public sealed class SettingsRoot
    {
        internal SettingsRoot(Database db) { DrawingSettings = new SettingsDrawing(db); }
        public SettingsDrawing DrawingSettings { get; }
    }
}
