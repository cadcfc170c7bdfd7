// Stand-in for Autodesk.Civil.Settings.DrawingUnitType: the linear unit of a drawing.
namespace Autodesk.Civil.Settings
{
    public enum DrawingUnitType
    {
        Feet = 30,
        Meters = 2,
    }
}
