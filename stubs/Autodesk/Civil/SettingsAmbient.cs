// Stand-in for Autodesk.Civil.Settings.SettingsAmbient: the drawing's ambient units and formats (distance, angle,
// area), kept in the header as Ambient.<group>.<name>. Defaults: feet, square feet, two decimals, rounded.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.Settings
{
    public sealed class SettingsAmbient
    {
        internal SettingsAmbient(Database db)
        {
            Distance = new DistanceGroup(db);
            Angle = new AngleGroup(db);
            Area = new AreaGroup(db);
        }

        public DistanceGroup Distance { get; }
        public AngleGroup Angle { get; }
        public AreaGroup Area { get; }

        public sealed class DistanceGroup
        {
            internal DistanceGroup(Database db)
            {
                Precision = new AmbientProperty<int>(db, "Ambient.Distance.Precision", 2);
                Rounding = new AmbientProperty<RoundingType>(db, "Ambient.Distance.Rounding", RoundingType.Decimal);
                Sign = new AmbientProperty<SignType>(db, "Ambient.Distance.Sign", SignType.Negative);
                Unit = new AmbientProperty<LinearUnitType>(db, "Ambient.Distance.Unit", LinearUnitType.Feet);
            }
            public AmbientProperty<int> Precision { get; }
            public AmbientProperty<RoundingType> Rounding { get; }
            public AmbientProperty<SignType> Sign { get; }
            public AmbientProperty<LinearUnitType> Unit { get; }
        }

        /// <summary>
        /// Only the angle precision is kept here, while the host's angle group also carries
        /// settings such as the angle unit and format.
        /// </summary>
        public sealed class AngleGroup
        {
            internal AngleGroup(Database db) { Precision = new AmbientProperty<int>(db, "Ambient.Angle.Precision", 4); }
            public AmbientProperty<int> Precision { get; }
        }

        public sealed class AreaGroup
        {
            internal AreaGroup(Database db)
            {
                Precision = new AmbientProperty<int>(db, "Ambient.Area.Precision", 2);
                Unit = new AmbientProperty<AreaUnitType>(db, "Ambient.Area.Unit", AreaUnitType.SquareFeet);
            }
            public AmbientProperty<int> Precision { get; }
            public AmbientProperty<AreaUnitType> Unit { get; }
        }
    }
}
