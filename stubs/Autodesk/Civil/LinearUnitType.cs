// Stand-in for Autodesk.Civil.LinearUnitType: the distance units of the civil ambient settings.
namespace Autodesk.Civil
{
    public enum LinearUnitType
    {
        Feet = 0, Meters = 1, Inches = 2, Miles = 3, Millimeters = 4, Centimeters = 5, Decimeters = 6, Kilometers = 7, Yards = 8,
        SurveyFeet = 9,
    }
}
