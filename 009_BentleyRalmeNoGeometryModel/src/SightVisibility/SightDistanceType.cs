/*
 * Three types from 0 to 2; Stopping is the zero default.
 */
namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    public enum SightDistanceType
    {
        Stopping = 0,
        Passing = 1,
        Overtaking = 2
    }
}
