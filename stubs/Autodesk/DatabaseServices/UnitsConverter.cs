// Stand-in for Autodesk.AutoCAD.DatabaseServices.UnitsConverter: the factor from one length unit to another.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// A factor divides the two units' sizes in metres: inches to millimetres gives 0.0254 / 0.001
    /// = 25.4. Undefined counts as metres here.
    /// </summary>
    public static class UnitsConverter
    {
        // Metres per unit.
        private static readonly Dictionary<UnitsValue, double> Metres = new Dictionary<UnitsValue, double>
        {
            { UnitsValue.Undefined, 1.0 }, { UnitsValue.Inches, 0.0254 }, { UnitsValue.Feet, 0.3048 }, { UnitsValue.Miles, 1609.344 },
            { UnitsValue.Millimeters, 0.001 }, { UnitsValue.Centimeters, 0.01 }, { UnitsValue.Meters, 1.0 }, { UnitsValue.Kilometers, 1000.0 },
            { UnitsValue.MicroInches, 0.0254e-6 }, { UnitsValue.Mils, 0.0254e-3 }, { UnitsValue.Yards, 0.9144 }, { UnitsValue.Angstroms, 1e-10 },
            { UnitsValue.Nanometers, 1e-9 }, { UnitsValue.Microns, 1e-6 }, { UnitsValue.Decimeters, 0.1 }, { UnitsValue.Dekameters, 10.0 },
            { UnitsValue.Hectometers, 100.0 }, { UnitsValue.Gigameters, 1e9 }, { UnitsValue.Astronomical, 1.495978707e11 },
            { UnitsValue.LightYears, 9.4607304725808e15 }, { UnitsValue.Parsecs, 3.0856775814913673e16 },
            { UnitsValue.UsSurveyFeet, 1200.0 / 3937.0 }, { UnitsValue.UsSurveyInch, 100.0 / 3937.0 },
            { UnitsValue.UsSurveyYard, 3600.0 / 3937.0 }, { UnitsValue.UsSurveyMile, 6336000.0 / 3937.0 },
        };

        /// <summary>How many target units make one source unit.</summary>
        public static double GetConversionFactor(UnitsValue from, UnitsValue to) => Metres[from] / Metres[to];
    }
}
