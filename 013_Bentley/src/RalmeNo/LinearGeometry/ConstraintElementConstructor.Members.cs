// The construction elements the geometry model's point rules intersect: each constraint on a point (a distance
// or direction from a point, a delta x/y in a rotated frame, a station or offset along an element, a profile station or offset)
// as the line or element on which the point must lie.
namespace Bentley.RalmeNo.LinearGeometry
{
    using System;
    using Bentley.GeometryNET;

    public sealed unsafe partial class ConstraintElementConstructor
        {
        /// <summary>The circle of the points at the distance from the point.</summary>
        public static LinearElement Distance(DPoint3d point, double distance)
            {
            return Circle.CreateByCenterRadius(point, distance);
            }

        /// <summary>The (infinite) line through the point in the direction.</summary>
        public static LinearElement Direction(DPoint3d point, double direction)
            {
            return Line.CreateByMidPointDirectionInfiniteDistance(point, direction);
            }

        /// <summary>The points dx from the point along the x axis of the frame rotated by the rotation.</summary>
        public static LinearElement dX(DPoint3d point, double dx, double rotation)
            {
            DPoint3d through = new DPoint3d(point.X + dx * Math.Cos(rotation), point.Y + dx * Math.Sin(rotation), point.Z);
            return Line.CreateByMidPointDirectionInfiniteDistance(through, rotation + Math.PI / 2.0);
            }

        /// <summary>The points dy from the point along the y axis of the frame rotated by the rotation.</summary>
        public static LinearElement dY(DPoint3d point, double dy, double rotation)
            {
            DPoint3d through = new DPoint3d(point.X - dy * Math.Sin(rotation), point.Y + dy * Math.Cos(rotation), point.Z);
            return Line.CreateByMidPointDirectionInfiniteDistance(through, rotation);
            }

        /// <summary>The points at the x (a profile's station) through the point's elevation.</summary>
        public static LinearElement X(double x, DPoint3d point)
            {
            return Line.CreateByMidPointDirectionInfiniteDistance(new DPoint3d(x, point.Y, point.Z), Math.PI / 2.0);
            }

        /// <summary>The element offset by the offset.</summary>
        public static LinearElement Offset(LinearElement element, double offset)
            {
            return element == null ? null : element.GetOffsetElement(offset, Base.__TOL__);
            }

        /// <summary>The line perpendicular to the element at the station (distance along it).</summary>
        public static LinearElement Station(LinearElement element, double station)
            {
            LinearPoint at = element == null ? null : element.GetPointAtDistanceOffset(station, 0.0, Base.__TOL__);
            return at == null ? null : Line.CreateByMidPointDirectionInfiniteDistance(at.Coordinates, at.TangentDirection + Math.PI / 2.0);
            }

        /// <summary>The element offset by the point's offset from it plus the delta.</summary>
        public static LinearElement DeltaOffset(LinearElement element, DPoint3d point, double deltaOffset)
            {
            LinearPoint projected = element == null ? null : element.ProjectPointOnPerpendicular(point, Base.__TOL__);
            return projected == null ? null : Offset(element, projected.Offset + deltaOffset);
            }

        /// <summary>The perpendicular at the point's station along the element plus the delta.</summary>
        public static LinearElement DeltaStation(LinearElement element, DPoint3d point, double deltaStation)
            {
            LinearPoint projected = element == null ? null : element.ProjectPointOnPerpendicular(point, Base.__TOL__);
            return projected == null ? null : Station(element, projected.DistanceAlong + deltaStation);
            }

        /// <summary>The profile moved up (or down) by the offset.</summary>
        public static LinearElement ProfileOffset(ProfileElement profile, double offset)
            {
            return profile == null ? null : profile.GetOffsetProfile(offset);
            }
        }
}
