/*
 * Four line types from 0 to 3; Desired is the default.
 */
namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    public enum SightLineType
    {
            Desired = 0,
            Relaxed = 1,
            Unacceptable = 2,
            TestLine = 3
    }
}
