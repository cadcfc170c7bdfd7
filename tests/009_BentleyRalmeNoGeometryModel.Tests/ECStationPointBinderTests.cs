using System;
using Bentley.RalmeNo;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Model;
using Xunit;

namespace GeometryModel.Tests
{
    // The civil model's load is not made to run twice at once, so these cases run apart from the other classes.
    [CollectionDefinition("station point binder", DisableParallelization = true)]
    public class StationPointBinderCollection
    {
    }

    // A station point as persistence builds it (its constrained point and the point's rule through their holders), read
    // through its class.
    [Collection("station point binder")]
    public class ECStationPointBinderTests
    {
        public ECStationPointBinderTests()
        {
            PlugInManager.Instance.LocatePlugInClassesInAssemblies(AppDomain.CurrentDomain.BaseDirectory, "Bentley.RalmeNo.*.dll");
            CivilModelLoader.GetInstance().Load(true);
        }

        [Fact]
        public void StationReadsTheConstrainedPointsDistanceAlong()
        {
            ConstrainedPointEntity2d constrained = ConstrainedPointEntity2d.Create();
            constrained.RuleHolder.ObjectReference = ConstrainedPointEntity2dRule.Create();
            constrained.DistanceAlong = 125.5;

            StationPoint point = StationPoint.Create(constrained);

            Assert.Equal(125.5, ECStationPointBinder.Class.CreateInstance(point)["StationPoint_Station"].DoubleValue);
        }
    }
}
