using System.Linq;
using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel;
using Xunit;

namespace GeometryModel.Tests
{
    // A list of point entities: the coordinates it gives in the order the points were added.
    public class PointListWithPropertiesTests
    {
        [Fact]
        public void CoordinatesAreThoseOfTheAddedPoints()
        {
            var list = PointListWithProperties.Create(new[] { PointEntity2d.Create(new DPoint3d(1, 2, 0)), PointEntity2d.Create(new DPoint3d(3, 4, 0)) });

            Assert.Equal(new[] { new DPoint3d(1, 2, 0), new DPoint3d(3, 4, 0) }, list.Coordinates.ToArray());
        }
    }
}
