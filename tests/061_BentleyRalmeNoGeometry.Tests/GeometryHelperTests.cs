/*
 * Calls the plain managed helpers of the geometry library directly: colinear point reduction,
 * plan-only point comparison, sector lookup around an origin, and the clipping tolerance read from
 * a configuration variable.
 */
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;
using Bentley.Host;
using Bentley.RalmeNo.Geometry;
using Xunit;

namespace RalmeNoGeometry.Tests
{
    // The managed helpers of the geometry elements; the surface and solid jobs reach the terrain engine or the host's
    // mesh and solid kernels and cannot run here.
    public class GeometryHelperTests
    {
        [Fact]
        public void ColinearRunsAreReducedToTheirEnds()
        {
            var points = new[]
            {
                new DPoint3d(0, 0, 0), new DPoint3d(1, 0, 5), new DPoint3d(2, 0, 0), new DPoint3d(2, 1, 0),
                new DPoint3d(2, 2, 0),
            };
            // In plan, (1,0,5) lies on the line from (0,0) to (2,0), so its height of 5 does not
            // keep it; (2,1) likewise lies between (2,0) and (2,2).
            var reduced = Helper.RemoveColinearPoints2D(points, 1e-9);
            Assert.Equal(new[] { points[0], points[2], points[4] }, reduced.ToArray());
        }

        [Fact]
        public void NearEqualComparesInPlanOnly()
        {
            // The points differ by 0.0005 in X, within 0.001, and the 30 in Z is ignored; 0.002 is
            // outside.
            Assert.True(Helper.NearEqualXY(new DPoint3d(1, 1, 0), new DPoint3d(1.0005, 1, 30), 0.001));
            Assert.False(Helper.NearEqualXY(new DPoint3d(1, 1, 0), new DPoint3d(1.002, 1, 0), 0.001));
        }

        [Fact]
        public void SectorOfAPointBetweenTwoRays()
        {
            var origin = new DPoint3d(5, 5, 0);
            var east = new DVector3d(1, 0, 0);
            var north = new DVector3d(0, 1, 0);
            // Points in each quadrant around (5,5): between the rays gives 1, opposite gives 3,
            // the other two give 2 and 4.
            Assert.Equal(1, SectorUtilities.GetSectorFromPointLocalisation(origin, east, north, new DPoint3d(6, 6, 0)));
            Assert.Equal(3, SectorUtilities.GetSectorFromPointLocalisation(origin, east, north, new DPoint3d(4, 4, 0)));
            Assert.Equal(2, SectorUtilities.GetSectorFromPointLocalisation(origin, east, north, new DPoint3d(6, 4, 0)));
            Assert.Equal(4, SectorUtilities.GetSectorFromPointLocalisation(origin, east, north, new DPoint3d(4, 6, 0)));
        }

        [Fact]
        public void ClippingToleranceComesFromTheNamedSetting()
        {
            // Without the variable the default is 1.0E-3; after defining it the property reads the
            // new value, so it is read on each access.
            Assert.Equal(1.0E-3, Helper.CorridorClippingBoundaryTol);
            ConfigurationManager.DefineVariable("_CorridorClippingBoundaryTol", "0.05");
            try
            {
                Assert.Equal(0.05, Helper.CorridorClippingBoundaryTol);
            }
            finally
            {
                // Removed so later tests see the default again.
                HostRuntime.Variables.Remove("_CorridorClippingBoundaryTol");
            }
        }
    }
}
