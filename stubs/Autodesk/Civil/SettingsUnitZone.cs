// Stand-in for Autodesk.Civil.Settings.SettingsUnitZone: the drawing's units and coordinate zone. The
// coordinate-system code is kept in the drawing's header (value CoordinateSystemCode), so it is saved with it.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.Settings
{
    public sealed class SettingsUnitZone
    {
        private readonly Database db;

        internal SettingsUnitZone(Database db) { this.db = db; }

        /// <summary>The code of the drawing's coordinate system; empty when none is assigned.</summary>
        public string CoordinateSystemCode
        {
            get => db.GetHeaderValue("CoordinateSystemCode") ?? "";
            set => db.SetHeaderValue("CoordinateSystemCode", value);
        }

        /// <summary>The drawing's linear unit, kept in the header (value DrawingUnits); feet when not set.</summary>
        public DrawingUnitType DrawingUnits
        {
            get => db.GetHeaderValue("DrawingUnits") == "Meters" ? DrawingUnitType.Meters : DrawingUnitType.Feet;
            set => db.SetHeaderValue("DrawingUnits", value.ToString());
        }
    }
}
