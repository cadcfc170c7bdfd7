// Stand-in for more of the host geometry library (Bentley.GeometryNET), for the civil geometry model
// (009_BentleyRalmeNoGeometryModel): a 2D point's tolerance test, column scaling of a matrix, the product of two
// transforms and a transform applied to an array in place, the circular arc from centre, start and end, the range of
// an array of points, a segment's closest point in plan, and whether an angle lies in a sweep.
using System;

namespace Bentley.GeometryNET
{
    public partial struct DPoint2d
    {
        /// <summary>True when both coordinates differ from the other point's by at most tolerance.</summary>
        public bool IsWithinTolerance(DPoint2d other, double tolerance)
        {
            return Math.Abs(X - other.X) <= tolerance && Math.Abs(Y - other.Y) <= tolerance;
        }
    }

    public partial struct DMatrix3d
    {
        /// <summary>Scales the first, second and third column by the factors.</summary>
        public void ScaleColumnsInPlace(double scaleX, double scaleY, double scaleZ)
        {
            XX *= scaleX; YX *= scaleX; ZX *= scaleX;
            XY *= scaleY; YY *= scaleY; ZY *= scaleY;
            XZ *= scaleZ; YZ *= scaleZ; ZZ *= scaleZ;
        }
    }

    public partial struct DTransform3d
    {
        /// <summary>The transform applying the right one first, then the left one.</summary>
        public static DTransform3d Multiply(DTransform3d left, DTransform3d right)
        {
            return left * right;
        }

        /// <summary>Replaces each point of the array by its transformed position.</summary>
        public void MultiplyArrayInPlace(DPoint3d[] points)
        {
            for (int i = 0; i < points.Length; i++)
                points[i] = Multiply(points[i]);
        }
    }

    public partial struct DEllipse3d
    {
        /// <summary>
        /// The circular arc about the centre from the start point, turning towards the end point (which gives only the
        /// direction) by less than half a turn in the plane of the three points; false when they are in one line or the
        /// start is at the centre.
        /// </summary>
        public static bool TryCircularArcFromCenterStartEnd(DPoint3d center, DPoint3d start, DPoint3d end, out DEllipse3d arc)
        {
            arc = new DEllipse3d();
            DVector3d vector0 = start - center;
            DVector3d toEnd = end - center;
            DVector3d normal = vector0.CrossProduct(toEnd);
            double radius = vector0.Magnitude;
            if (radius == 0 || normal.Magnitude <= 1.0e-14 * radius * toEnd.Magnitude)
                return false;
            DVector3d vector90 = normal.CrossProduct(vector0);
            vector90.ScaleInPlace(radius / vector90.Magnitude);
            double sweep = Math.Atan2(normal.Magnitude, vector0.DotProduct(toEnd));
            arc = new DEllipse3d(center, vector0, vector90, Angle.FromRadians(0), Angle.FromRadians(sweep));
            return true;
        }
    }

    public static class RangeSegmentSweepMembers
    {
        extension(DRange3d)
        {
            /// <summary>The smallest range holding the points (the null range for none).</summary>
            public static DRange3d FromArray(DPoint3d[] points)
            {
                return points.Length == 0 ? DRange3d.NullRange : DRange3d.FromPoints(points);
            }
        }

        extension(DSegment3d segment)
        {
            /// <summary>
            /// The fraction along the segment and the point of it nearest the space point in plan (on the segment's line
            /// when extend is true, else within its ends); false (fraction 0, the start) for a segment of no length in plan.
            /// </summary>
            public bool ClosestFractionAndPointXY(DPoint3d spacePoint, bool extend, out double fraction, out DPoint3d closePoint)
            {
                DPoint3d start = segment.StartPoint, end = segment.EndPoint;
                double dx = end.X - start.X, dy = end.Y - start.Y, length2 = dx * dx + dy * dy;
                fraction = 0;
                closePoint = start;
                if (length2 == 0)
                    return false;
                fraction = ((spacePoint.X - start.X) * dx + (spacePoint.Y - start.Y) * dy) / length2;
                if (!extend)
                    fraction = Math.Max(0, Math.Min(1, fraction));
                closePoint = new DPoint3d(start.X + fraction * dx, start.Y + fraction * dy, start.Z + fraction * (end.Z - start.Z));
                return true;
            }
        }

        extension(Angle angle)
        {
            /// <summary>True when the angle's direction lies in the sweep from the start (either turning way, ends included).</summary>
            public bool InSweep(Angle start, Angle sweep)
            {
                double twoPi = 2.0 * Math.PI;
                if (Math.Abs(sweep.Radians) >= twoPi)
                    return true;
                double offset = (angle.Radians - start.Radians) % twoPi;
                if (sweep.Radians >= 0)
                    return (offset < 0 ? offset + twoPi : offset) <= sweep.Radians;
                return (offset > 0 ? offset - twoPi : offset) >= sweep.Radians;
            }
        }
    }
}
