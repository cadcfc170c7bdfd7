// Constructors of the linear elements that the geometry model calls: line strings and closed line strings
// through points, closed complexes of components, compound elements of a plan and a profile (native work reached
// through NativeElementConstruction, declared without bodies), and a profile line through a point along a direction.
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    public unsafe partial class LineString
    {
        /// <summary>A line string through the points.</summary>
        public LineString(DPoint3d[] points)
            : this((IBcLinearLineString*)NativeElementConstruction.LineString(points, false))
        {
        }
    }

    public unsafe partial class LineString3d
    {
        /// <summary>A 3D line string through the points.</summary>
        public LineString3d(DPoint3d[] points)
            : this((IBcProfiledLinearEl*)NativeElementConstruction.LineString(points, true))
        {
        }
    }

    public unsafe partial class ClosedLineString3d
    {
        /// <summary>A closed 3D line string through the points (closed back to the first).</summary>
        public ClosedLineString3d(DPoint3d[] points)
            : base(NativeElementConstruction.ClosedLineString3d(points))
        {
        }
    }

    public partial class ClosedLinearComplex
    {
        /// <summary>A closed complex of the components, joined end to end.</summary>
        public ClosedLinearComplex(LinearElement[] components)
            : base(components)
        {
        }

        public ClosedLinearComplex(IEnumerable<LinearElement> components)
            : this(new List<LinearElement>(components).ToArray())
        {
        }
    }

    public unsafe sealed partial class CompoundElement
    {
        /// <summary>The 3D element of a plan element and the profile along it.</summary>
        public CompoundElement(LinearElement planElement, ProfileElement profile)
            : this(NativeElementConstruction.Compound(planElement, profile))
        {
        }
    }

    public unsafe partial class ProfileLine
    {
        /// <summary>The profile line through the point along the direction, from the start to the end distance from the point.</summary>
        public ProfileLine(DPoint3d point, DVector3d direction, double startDistance, double endDistance)
            : this(PointAlong(point, direction, startDistance), PointAlong(point, direction, endDistance))
        {
        }

        private static DPoint3d PointAlong(DPoint3d point, DVector3d direction, double distance)
        {
            double length = Math.Sqrt(direction.X * direction.X + direction.Y * direction.Y);
            if (length == 0.0)
                throw new ArgumentException("The direction has no length.", "direction");
            return new DPoint3d(point.X + direction.X / length * distance, point.Y + direction.Y / length * distance, point.Z);
        }
    }

    internal static class NativeElementConstruction
    {
        internal static unsafe IBcLinearEl* LineString(DPoint3d[] points, bool is3d)
        {
            if (points == null)
                throw new ArgumentNullException("points");
            fixed (DPoint3d* pointsP = points)
                return NativeLinearGeometry.CreateLineString(pointsP, points.Length, Base.__TOL__, false, is3d);
        }

        internal static unsafe IBcProfiledLinearEl* ClosedLineString3d(DPoint3d[] points)
        {
            if (points == null)
                throw new ArgumentNullException("points");
            fixed (DPoint3d* pointsP = points)
                return CreateClosedLineString3d(pointsP, points.Length, Base.__TOL__);
        }

        internal static unsafe IBcProfiledLinearEl* Compound(LinearElement planElement, ProfileElement profile)
        {
            if (planElement == null)
                throw new ArgumentNullException("planElement");
            if (profile == null)
                throw new ArgumentNullException("profile");
            IBcProfiledLinearEl* compound = CreateCompoundElement(planElement.GetNativeElement(), (IBcLinearEl*)profile.GetNativeElement());
            GC.KeepAlive(planElement);
            GC.KeepAlive(profile);
            return compound;
        }

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private static extern unsafe IBcProfiledLinearEl* CreateClosedLineString3d(DPoint3d* points, int count, double tolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private static extern unsafe IBcProfiledLinearEl* CreateCompoundElement(IBcLinearEl* planElement, IBcLinearEl* profile);
    }
}
