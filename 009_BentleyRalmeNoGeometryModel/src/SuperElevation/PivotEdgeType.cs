/*
 * LeftEdge is zero and RightEdge is one; an unset value means LeftEdge.
 */
namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public enum PivotEdgeType
        {
            LeftEdge = 0,
            RightEdge = 1
        }
}
