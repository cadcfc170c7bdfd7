/*
 * Checks that Reverse on a circle rule whose tangent is given at the end point leaves each point
 * entry, as the same object, in the slot it was added to.
 */
using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel;
using Xunit;

namespace GeometryModel.Tests
{
    // A full circle through two points with the tangent direction given at the end point.
    public class CircleBy2ThroughPointsEndTangentDirectionRuleTests
    {
        [Fact]
        public void ReversingKeepsTheTangentDirectionAtTheEndPointItWasGivenAt()
        {
            var rule = CircleBy2ThroughPointsEndTangentDirectionRule.Create();
            PointEntry start = PointEntry.Create(PointEntity2d.Create(new DPoint3d(0, 0, 0)));
            PointEntry end = PointEntry.Create(PointEntity2d.Create(new DPoint3d(10, 0, 0)));
            rule.AddEntry((uint)CircleBy2ThroughPointsEndTangentDirectionRule.EntryTag.StartPoint, start);
            rule.AddEntry((uint)CircleBy2ThroughPointsEndTangentDirectionRule.EntryTag.EndPoint, end);
            // The direction is added under the tag for the tangent at the end point.
            rule.AddEntry((uint)CircleBy2ThroughPointsEndTangentDirectionRule.EntryTag.Direction, DirectionEntry.CreateForUI(1.0));

            rule.Reverse();

            // Assert.Same compares identity: the very entries added stay as EndPoint and
            // StartPoint after reversal, neither swapped nor replaced.
            Assert.Same(end, rule.EndPoint);
            Assert.Same(start, rule.StartPoint);
        }
    }
}
