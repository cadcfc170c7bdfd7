// Stand-in for Autodesk.AutoCAD.DatabaseServices.UnitsValue: the drawing's insertion units (INSUNITS).
namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// UnitsConverter holds a factor for each of these 25 values.
    /// </summary>
    public enum UnitsValue
    {
        Undefined = 0, Inches = 1, Feet = 2, Miles = 3, Millimeters = 4, Centimeters = 5, Meters = 6, Kilometers = 7,
        MicroInches = 8, Mils = 9, Yards = 10, Angstroms = 11, Nanometers = 12, Microns = 13, Decimeters = 14,
        Dekameters = 15, Hectometers = 16, Gigameters = 17, Astronomical = 18, LightYears = 19, Parsecs = 20,
        UsSurveyFeet = 21, UsSurveyInch = 22, UsSurveyYard = 23, UsSurveyMile = 24,
    }
}
