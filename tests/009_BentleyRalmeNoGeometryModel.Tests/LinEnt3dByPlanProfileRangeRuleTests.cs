using Bentley.RalmeNo.GeometryModel;
using Xunit;

namespace GeometryModel.Tests
{
    // The range of a 3d element by plan and profile, cut at the start and end distances it is given.
    public class LinEnt3dByPlanProfileRangeRuleTests
    {
        [Fact]
        public void NewDistancesReplaceTheOnesAlreadyGiven()
        {
            LinEnt3dByPlanProfileRangeRule rule = LinEnt3dByPlanProfileRangeRule.Create();
            rule.SetDistanceDefinition(new DistanceDefinition(new DistanceAlongEntry(10.0), new DistanceAlongEntry(50.0)));

            rule.SetDistanceDefinition(new DistanceDefinition(new DistanceAlongEntry(20.0), new DistanceAlongEntry(80.0)));

            Assert.Equal(20.0, rule.StartCutDistance);
            Assert.Equal(80.0, rule.EndCutDistance);
        }
    }
}
