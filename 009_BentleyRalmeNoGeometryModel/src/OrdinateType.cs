/*
 * Ordinates numbered 0 to 10; the d-prefixed members 7 to 10 follow the absolute X, Y, Station and
 * Offset members.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum OrdinateType
    {
        None = 0,
        X = 1,
        Y = 2,
        Distance = 3,
        Direction = 4,
        Station = 5,
        Offset = 6,
        dX = 7,
        dY = 8,
        dStation = 9,
        dOffset = 10
    }
}
