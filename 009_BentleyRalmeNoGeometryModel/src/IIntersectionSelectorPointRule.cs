/*
 * An internal contract that sets a near point on the implementing rule.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.GeometryNET;

    internal interface IIntersectionSelectorPointRule
    {
        void SetIntersectionSelectorPoint(DPoint3d nearPoint);
    }
}
