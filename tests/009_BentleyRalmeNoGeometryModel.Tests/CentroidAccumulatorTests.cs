/*
 * Checks that swept-area sums over closed contours give the expected area and projected centroid.
 * Each test feeds segments, and in one case an arc, into a fresh accumulator. It then reads
 * GetProjectedCentroid for a view index and, in some tests, GetArea. View 2 reads the xy plane and
 * view 0 the yz plane. The tests show that the projected area is signed by winding while GetArea
 * is not, and that a contour enclosing no area makes the call return false.
 */
using System;
using Bentley.Geometry.CentroidCalculations;
using Bentley.GeometryNET;
using Xunit;

namespace GeometryModel.Tests
{
    // The centroid sums: the area and centroid of a closed contour swept from its first point.
    public class CentroidAccumulatorTests
    {
        /// <summary>
        /// Treats xy as a flat list of x,y pairs at z = 0 and feeds each consecutive pair of points
        /// as one segment; a contour is closed only if the caller repeats its first point at the
        /// end.
        /// </summary>
        private static void Sweep(CentroidAccumulator accumulator, params double[] xy)
        {
            // The i + 3 bound stops at the last full segment: 10 numbers (5 points) give 4
            // segments, and a trailing odd number is ignored.
            for (int i = 0; i + 3 < xy.Length; i += 2)
                accumulator.AccumulateSweptArea(new DPoint3d(xy[i], xy[i + 1], 0), new DPoint3d(xy[i + 2], xy[i + 3], 0));
        }

        [Fact]
        public void RectangleGivesItsAreaAndCentre()
        {
            var accumulator = new CentroidAccumulator();
            // Rectangle x 2..6, y 1..4, counter-clockwise: area 4 x 3 = 12, centre ((2+6)/2,
            // (1+4)/2) = (4, 2.5).
            Sweep(accumulator, 2, 1, 6, 1, 6, 4, 2, 4, 2, 1);

            // A true return means a nonzero area was found in the xy view.
            Assert.True(accumulator.GetProjectedCentroid(2, out DPoint3d centroid, out double projectedArea));
            Assert.Equal(12.0, accumulator.GetArea(), 9);
            Assert.Equal(12.0, projectedArea, 9);
            Assert.Equal(4.0, centroid.X, 9);
            Assert.Equal(2.5, centroid.Y, 9);
        }

        [Fact]
        public void RectangleInTheYzPlaneGivesItsAreaForView0()
        {
            var accumulator = new CentroidAccumulator();
            // The same rectangle's numbers, used as y,z pairs with x = 0, so only the view along x
            // sees its area.
            double[] yz = { 2, 1, 6, 1, 6, 4, 2, 4, 2, 1 };
            for (int i = 0; i + 3 < yz.Length; i += 2)
                accumulator.AccumulateSweptArea(new DPoint3d(0, yz[i], yz[i + 1]), new DPoint3d(0, yz[i + 2], yz[i + 3]));

            // View 0 gives the centroid in Y and Z: Y = (2+6)/2 = 4, Z = (1+4)/2 = 2.5.
            Assert.True(accumulator.GetProjectedCentroid(0, out DPoint3d centroid, out double projectedArea));
            Assert.Equal(12.0, projectedArea, 9);
            Assert.Equal(4.0, centroid.Y, 9);
            Assert.Equal(2.5, centroid.Z, 9);
        }

        [Fact]
        public void QuarterDiskFromArcAndChordsGivesItsSectorCentroid()
        {
            double r = 3;
            // Quarter circle of radius 3 from angle 0 to pi/2, running counter-clockwise from
            // (3,0) to (0,3).
            var arc = new DEllipse3d(DPoint3d.Zero, new DVector3d(r, 0, 0), new DVector3d(0, r, 0), Angle.FromRadians(0), Angle.FromRadians(Math.PI / 2));
            var accumulator = new CentroidAccumulator();
            accumulator.AccumulateSweptArea(ref arc);
            // Two chords close the arc back from its end (0,3), through the centre, to its start
            // (3,0).
            Sweep(accumulator, 0, r, 0, 0, r, 0);

            Assert.True(accumulator.GetProjectedCentroid(2, out DPoint3d centroid, out double projectedArea));
            // Quarter disk area pi r^2 / 4 = 9pi/4, about 7.069; a quarter-disk centroid lies
            // 4r/(3pi), about 1.273, along each axis.
            Assert.Equal(Math.PI * r * r / 4, accumulator.GetArea(), 9);
            Assert.Equal(4 * r / (3 * Math.PI), centroid.X, 9);
            Assert.Equal(4 * r / (3 * Math.PI), centroid.Y, 9);
        }

        [Fact]
        public void ClockwiseContourHasNegativeProjectedAreaButTheSameCentroid()
        {
            var accumulator = new CentroidAccumulator();
            // The 2 by 2 square walked clockwise: up, right, down, back to the origin.
            Sweep(accumulator, 0, 0, 0, 2, 2, 2, 2, 0, 0, 0);

            Assert.True(accumulator.GetProjectedCentroid(2, out DPoint3d centroid, out double projectedArea));
            // Clockwise winding gives a projected area of -4, while GetArea gives 4 and the
            // centroid is still the centre (1, 1).
            Assert.Equal(-4.0, projectedArea, 9);
            Assert.Equal(4.0, accumulator.GetArea(), 9);
            Assert.Equal(1.0, centroid.X, 9);
            Assert.Equal(1.0, centroid.Y, 9);
        }

        [Fact]
        public void FlatContourHasNoCentroidAndFallsBackToTheReferencePoint()
        {
            var accumulator = new CentroidAccumulator();
            // All points lie on y = 5, going out to (9,5) and back to (5,5), so the sweep encloses
            // no area.
            Sweep(accumulator, 5, 5, 7, 5, 9, 5, 5, 5);

            // With zero area the call returns false and gives (5, 5), the point the sweep started
            // from, as the centroid.
            Assert.False(accumulator.GetProjectedCentroid(2, out DPoint3d centroid, out double projectedArea));
            Assert.Equal(0.0, projectedArea, 9);
            Assert.Equal(5.0, centroid.X, 9);
            Assert.Equal(5.0, centroid.Y, 9);
        }
    }
}
