using Bentley.RalmeNo.Common;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// A point on a linear element: its coordinates, where it lies along the element (distance, chord distance,
    /// parameter, sub-component), its offset, the tangent there and the curvature; a point beyond the element's ends
    /// lies on its extension.
    /// </summary>
    public partial class LinearPoint
    {
        public LinearPoint(DPoint3d coordinates, double distanceAlong, double offset, DVector3d tangentVector,
            Curvature curvature, double parameter, double chordDistance, int subComponentIndex, bool isOnExtension,
            DPoint3d pointOnExtension, double distanceOnExtension, double offsetOnExtension)
        {
            Coordinates = coordinates;
            DistanceAlong = distanceAlong;
            Offset = offset;
            TangentVector = tangentVector;
            Curvature = curvature;
            Parameter = parameter;
            ChordDistance = chordDistance;
            SubComponentIndex = subComponentIndex;
            IsOnExtension = isOnExtension;
            PointOnExtension = pointOnExtension;
            DistanceOnExtension = distanceOnExtension;
            OffsetOnExtension = offsetOnExtension;
        }

        public DPoint3d Coordinates { get; set; }
        /// <summary>The element the point was measured on (when it came from one).</summary>
        public LinearElement LinearElement { get; set; }
        public double DistanceAlong { get; set; }
        public double Offset { get; set; }
        public DVector3d TangentVector { get; set; }
        public Curvature Curvature { get; set; }
        public double Parameter { get; set; }
        public double ChordDistance { get; set; }
        public int SubComponentIndex { get; set; }
        public bool IsOnExtension { get; set; }
        public DPoint3d PointOnExtension { get; set; }
        public double DistanceOnExtension { get; set; }
        public double OffsetOnExtension { get; set; }

        /// <summary>Direction of the tangent in the XY plane, in radians.</summary>
        public double TangentDirection
        {
            get { return System.Math.Atan2(TangentVector.Y, TangentVector.X); }
        }

        /// <summary>The tangent vector as a point (its components).</summary>
        public DPoint3d Tangent
        {
            get { return new DPoint3d(TangentVector.X, TangentVector.Y, TangentVector.Z); }
        }

        public LinearPoint ShallowCopy()
        {
            return (LinearPoint)MemberwiseClone();
        }
    }
}
