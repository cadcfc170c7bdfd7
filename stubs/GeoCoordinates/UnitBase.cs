// Stand-in for the host's unit kinds (Bentley.GeoCoordinatesNET.UnitBase): what a linear unit is a multiple of.
namespace Bentley.GeoCoordinatesNET
{
    public enum UnitBase
    {
        Unknown = 0,
        Meter = 1,
        UsSurveyFoot = 2,
    }
}
