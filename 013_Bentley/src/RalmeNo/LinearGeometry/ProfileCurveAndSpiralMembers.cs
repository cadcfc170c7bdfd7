// Members of the profile curves, arcs and spirals that the geometry model reads: a profile curve's slopes,
// vertical point of intersection (VPI), tangent lengths and K value (computed here from its end points and tangents),
// a plan arc's point of intersection, a profiled element's elevation along it, and a spiral's radii, sweep, deflection,
// hand, start direction and local abscissa (native values read through NativeCurveValues, declared without bodies).
using System;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    internal static class TangentIntersection
    {
        /// <summary>Where the line through the first point with the first slope meets the one through the second with the second slope (x along, y elevation).</summary>
        internal static DPoint3d OfSlopes(DPoint3d start, double startSlope, DPoint3d end, double endSlope)
        {
            if (Math.Abs(startSlope - endSlope) < Base.__TOL__)
                return new DPoint3d((start.X + end.X) / 2.0, (start.Y + end.Y) / 2.0, 0.0);
            double x = (end.Y - start.Y + startSlope * start.X - endSlope * end.X) / (startSlope - endSlope);
            return new DPoint3d(x, start.Y + startSlope * (x - start.X), 0.0);
        }

        /// <summary>Where the lines through two plan points along their directions meet.</summary>
        internal static DPoint3d OfDirections(DPoint3d start, DVector3d startDirection, DPoint3d end, DVector3d endDirection)
        {
            double denominator = startDirection.X * endDirection.Y - startDirection.Y * endDirection.X;
            if (Math.Abs(denominator) < Base.__TOL__)
                return new DPoint3d((start.X + end.X) / 2.0, (start.Y + end.Y) / 2.0, (start.Z + end.Z) / 2.0);
            double t = ((end.X - start.X) * endDirection.Y - (end.Y - start.Y) * endDirection.X) / denominator;
            return new DPoint3d(start.X + t * startDirection.X, start.Y + t * startDirection.Y, start.Z);
        }
    }

    public unsafe partial class ProfileCircularArc
    {
        public double StartSlope
        {
            get
            {
                DPoint3d tangent = StartPoint.Tangent;
                return tangent.Y / tangent.X;
            }
        }

        public double EndSlope
        {
            get
            {
                DPoint3d tangent = EndPoint.Tangent;
                return tangent.Y / tangent.X;
            }
        }

        /// <summary>Where the start and end tangents meet.</summary>
        public DPoint3d VPIPoint
        {
            get { return TangentIntersection.OfSlopes(StartPoint.Coordinates, StartSlope, EndPoint.Coordinates, EndSlope); }
        }

        /// <summary>Horizontal length from the VPI to the end.</summary>
        public double RightLength
        {
            get { return EndPoint.Coordinates.X - VPIPoint.X; }
        }
    }

    public unsafe partial class ProfileParabola
    {
        /// <summary>Where the start and end tangents meet.</summary>
        public DPoint3d VPIPoint
        {
            get { return TangentIntersection.OfSlopes(StartPoint.Coordinates, StartSlope, EndPoint.Coordinates, EndSlope); }
        }

        /// <summary>Horizontal length from the start to the VPI.</summary>
        public double LeftLength
        {
            get { return VPIPoint.X - StartPoint.Coordinates.X; }
        }

        /// <summary>Horizontal length from the VPI to the end.</summary>
        public double RightLength
        {
            get { return EndPoint.Coordinates.X - VPIPoint.X; }
        }

        /// <summary>The horizontal length for one percent of grade change (length / |grade change in percent|).</summary>
        public double KValue
        {
            get
            {
                double gradeChange = Math.Abs(EndSlope - StartSlope) * 100.0;
                return gradeChange == 0.0 ? double.PositiveInfinity : ProjectedLength / gradeChange;
            }
        }
    }

    public partial class CircularArc
    {
        /// <summary>Where the tangents at the start and end meet; false (no PI) when they are parallel.</summary>
        public bool PIPoint(out DPoint3d piPoint)
        {
            LinearPoint start = StartPoint, end = EndPoint;
            piPoint = TangentIntersection.OfDirections(start.Coordinates, start.TangentVector, end.Coordinates, end.TangentVector);
            return Math.Abs(start.TangentVector.X * end.TangentVector.Y - start.TangentVector.Y * end.TangentVector.X) >= Base.__TOL__;
        }
    }

    public unsafe abstract partial class ProfiledElement
    {
        /// <summary>The elevation at the distance along the element.</summary>
        public double GetZAtDistance(double distanceAlong)
        {
            return GetPointAtDistanceOffset(distanceAlong, 0.0).Coordinates.Z;
        }

        /// <summary>The elevation at the parameter of the element.</summary>
        public double GetZAtParameter(double parameter)
        {
            double z = NativeCurveValues.GetZAtParameter(getBcLinearEl(), parameter);
            GC.KeepAlive(this);
            return z;
        }
    }

    public unsafe partial class Spiral
    {
        private double SpiralValue(int which)
        {
            double value = NativeCurveValues.GetSpiralValue(GetUnmanagedSpiral(), which);
            GC.KeepAlive(this);
            return value;
        }

        public double StartRadius { get { return SpiralValue(0); } }

        public double EndRadius { get { return SpiralValue(1); } }

        /// <summary>The signed change of direction from start to end.</summary>
        public double SweepAngle { get { return SpiralValue(2); } }

        /// <summary>The absolute change of direction from start to end.</summary>
        public double Deflection { get { return Math.Abs(SweepAngle); } }

        /// <summary>The direction of the tangent at the start.</summary>
        public double StartDirection { get { return SpiralValue(3); } }

        /// <summary>The local abscissa of the spiral's end (along the start tangent).</summary>
        public double Xs { get { return SpiralValue(4); } }

        public Hand Hand { get { return SweepAngle < 0.0 ? Hand.Clockwise : Hand.CounterClockwise; } }
    }

    internal static class NativeCurveValues
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetSpiralValue(IBcLinearSpiral* spiral, int which);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetZAtParameter(IBcLinearEl* element, double parameter);
    }
}
