/*
 * Tests for the managed helpers of the linear geometry code: classifying clothoid spirals and
 * computing their parameters, comparing directions and plan points within tolerance, start and end
 * flags of a curve set, and keeping only the outer loops of a set of closed point lists.
 */
using System;
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Xunit;

namespace LinearGeometry.Tests
{
    // The managed jobs of the linear geometry kernel; everything that builds or measures an element is native and
    // cannot run here.
    public class ClothoidUtilTests
    {
        [Fact]
        public void SpiralTypeFollowsTheRadii()
        {
            // The case follows which radius is zero and which is larger: 0 then 300 gives 1, 300
            // then 0 gives 2, a falling 600 to 300 gives 3, and a rising 300 to 600 gives 4.
            Assert.Equal(1, GpkClothoidUtil.CalculateSpiralType(0.0, 300.0));
            Assert.Equal(2, GpkClothoidUtil.CalculateSpiralType(300.0, 0.0));
            Assert.Equal(3, GpkClothoidUtil.CalculateSpiralType(600.0, 300.0));
            Assert.Equal(4, GpkClothoidUtil.CalculateSpiralType(300.0, 600.0));
        }

        [Fact]
        public void NormalClothoidParameterIsSignedRootOfLengthTimesRadius()
        {
            // For type 1 the parameter is the root of length times end radius, sqrt(100 * 400) =
            // 200, and it takes the sign of the length. An unknown type such as 7 gives 0.
            Assert.Equal(Math.Sqrt(100.0 * 400.0), GpkClothoidUtil.CalculateParameter(1, 100.0, 0.0, 400.0), 9);
            Assert.Equal(-Math.Sqrt(100.0 * 400.0), GpkClothoidUtil.CalculateParameter(1, -100.0, 0.0, 400.0), 9);
            Assert.Equal(0.0, GpkClothoidUtil.CalculateParameter(7, 100.0, 0.0, 400.0));
        }

        [Fact]
        public void TransitionAbscissaeSpanTheSpiralLength()
        {
            double length = 80.0, radius1 = 900.0, radius2 = 300.0;
            // A radius falling from 900 to 300 is type 3. Its start and end abscissae must differ
            // by exactly the length of 80.
            int type = GpkClothoidUtil.CalculateSpiralType(radius1, radius2);
            double parameter = GpkClothoidUtil.CalculateParameter(type, length, radius1, radius2);
            double start = GpkClothoidUtil.CalculateStartAbscissa(type, parameter, length, radius1);
            double end = GpkClothoidUtil.CalculateEndAbscissa(type, parameter, length, radius2);
            Assert.Equal(length, end - start, 9);
            // Type 1 starts at its origin, so its start is 0 and its end equals the length,
            // whatever parameter is passed.
            Assert.Equal(0.0, GpkClothoidUtil.CalculateStartAbscissa(1, parameter, length, radius1));
            Assert.Equal(length, GpkClothoidUtil.CalculateEndAbscissa(1, parameter, length, radius2));
        }
    }

    public class ComparisonTests
    {
        [Fact]
        public void OppositeHeadingsOfPiAreTheSameDirection()
        {
            // Plus and minus pi count as one heading. Two values 0.001 apart across the wrap fail
            // the plain comparison, while the normalized comparison accepts a gap of 0.0004 across
            // it.
            Assert.True(ComparisonHelpers.DirectionNearEqual(Math.PI, -Math.PI));
            Assert.False(ComparisonHelpers.DirectionNearEqual(0.0005, 2 * Math.PI - 0.0005));
            Assert.True(ComparisonHelpers.NormalizedDirectionsNearEqual(0.0, 2 * Math.PI - 0.0004));
            Assert.False(ComparisonHelpers.NormalizedDirectionsNearEqual(0.0, 1.0));
        }

        [Fact]
        public void PointsCompareInPlanOnly()
        {
            // Only x and y count: a z gap of 50 with an x gap of 0.00005 still matches, but an x
            // gap of 0.001 does not.
            Assert.True(ComparisonHelpers.PointsNearEqual(new DPoint3d(1, 2, 0), new DPoint3d(1.00005, 2, 50)));
            Assert.False(ComparisonHelpers.PointsNearEqual(new DPoint3d(1, 2, 0), new DPoint3d(1.001, 2, 0)));
        }
    }

    public class CurveSetInfoTests
    {
        [Fact]
        public void TheOnlyComponentIsBothStartAndEnd()
        {
            var info = new CurveSetInfo();
            info.SetIsStart();
            info.SetIsEnd();
            Assert.True(info.IsStart);
            Assert.True(info.IsEnd);
        }
    }

    public class OuterLoopTests
    {
        /// <summary>
        /// Returns four counterclockwise corners of an axis-aligned square, without repeating the
        /// first point.
        /// </summary>
        private static List<DPoint3d> Square(double x, double y, double size)
        {
            return new List<DPoint3d>
            {
                new DPoint3d(x, y, 0), new DPoint3d(x + size, y, 0), new DPoint3d(x + size, y + size, 0),
                new DPoint3d(x, y + size, 0),
            };
        }

        [Fact]
        public void HolesAreDroppedAndSeparateAreasKept()
        {
            var outer = Square(0, 0, 10);
            var hole = Square(2, 2, 3);
            var separate = Square(20, 0, 5);
            // The hole lies inside the outer square and is dropped, while the far square shares no
            // area and is kept. Contains compares lists by reference, so the result holds the very
            // lists that were passed in.
            var loops = LinearElement.CollectOuterLoops(new List<List<DPoint3d>> { hole, outer, separate });
            Assert.Equal(2, loops.Count);
            Assert.Contains(outer, loops);
            Assert.Contains(separate, loops);
        }
    }
}
