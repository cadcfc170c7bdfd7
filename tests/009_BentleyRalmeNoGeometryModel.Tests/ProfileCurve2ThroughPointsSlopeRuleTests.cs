/*
 * Checks that reversing a profile curve rule mirrors its stations and slope about station zero,
 * whether the slope is held at the start or at the end. Both tests build the same two points and
 * slope and differ only in the rule type and the tag of its slope entry.
 */
using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel;
using Xunit;

namespace GeometryModel.Tests
{
    // A profile curve through two stations with a slope at its start or its end: reversing the profile.
    public class ProfileCurve2ThroughPointsSlopeRuleTests
    {
        [Fact]
        public void ReversingAStartSlopeCurveMirrorsTheStationsAndTheSlope()
        {
            var rule = ProfileCurve2ThroughPointsStartSlopeRule.Create();
            // Points are station and elevation: station 100 at elevation 10, station 200 at
            // elevation 12.
            rule.AddEntry((uint)ProfileCurve2ThroughPointsRule.EntryTag.StartPoint, PointEntry.Create(PointEntity2d.Create(new DPoint3d(100, 10, 0))));
            rule.AddEntry((uint)ProfileCurve2ThroughPointsRule.EntryTag.EndPoint, PointEntry.Create(PointEntity2d.Create(new DPoint3d(200, 12, 0))));
            rule.AddEntry((uint)ProfileCurve2ThroughPointsStartSlopeRule.EntryTag.Slope, new SlopeEntry(0.02));

            // ReverseRule is called with null; afterwards the start station reads -100 and the
            // slope 0.02 has become -0.02.
            rule.ReverseRule(null);

            Assert.Equal(-100.0, rule.StartPoint.Value.X, 9);
            Assert.Equal(-0.02, rule.Slope.Value, 9);
        }

        [Fact]
        public void ReversingAnEndSlopeCurveMirrorsTheStationsAndTheSlope()
        {
            var rule = ProfileCurve2ThroughPointsEndSlopeRule.Create();
            rule.AddEntry((uint)ProfileCurve2ThroughPointsRule.EntryTag.StartPoint, PointEntry.Create(PointEntity2d.Create(new DPoint3d(100, 10, 0))));
            rule.AddEntry((uint)ProfileCurve2ThroughPointsRule.EntryTag.EndPoint, PointEntry.Create(PointEntity2d.Create(new DPoint3d(200, 12, 0))));
            rule.AddEntry((uint)ProfileCurve2ThroughPointsEndSlopeRule.EntryTag.Slope, new SlopeEntry(0.02));

            // The end-slope rule reverses the same way: start station -100, slope -0.02.
            rule.ReverseRule(null);

            Assert.Equal(-100.0, rule.StartPoint.Value.X, 9);
            Assert.Equal(-0.02, rule.Slope.Value, 9);
        }
    }
}
