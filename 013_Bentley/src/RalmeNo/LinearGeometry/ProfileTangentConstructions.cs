// Profile constructions the geometry model calls: the arcs tangent to a profile element through or at a point
// and ending at another (or of a given radius), and the lines tangent to two profile elements. The tangency solver is
// native (reached through NativeTangentConstruction, declared without bodies); each solution comes back as a native
// element and is wrapped by the managed factory.
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    public partial class ProfileCircularArcConstructor
    {
        /// <summary>The arcs tangent to the element that pass through the point and end at the end point.</summary>
        public static ProfileCircularArc[] CreateTangentCircularArc(LinearElement element, DPoint3d thruPoint, DPoint3d endPoint)
        {
            return NativeTangentConstruction.Solutions<ProfileCircularArc>(element, null, thruPoint, endPoint, 0.0, false);
        }

        /// <summary>The arcs of the radius tangent to the element between the two points.</summary>
        public static ProfileCircularArc[] CreateTangentCircularArc(LinearElement element, DPoint3d startPoint, DPoint3d endPoint, double radius)
        {
            return NativeTangentConstruction.Solutions<ProfileCircularArc>(element, null, startPoint, endPoint, radius, true);
        }
    }

    public partial class ProfileLineConstructor
    {
        /// <summary>The lines tangent to both profile elements.</summary>
        public static ProfileLine[] CreateLineTangentToTwoElements(LinearElement element1, LinearElement element2)
        {
            if (element2 == null)
                throw new ArgumentNullException("element2");
            return NativeTangentConstruction.Solutions<ProfileLine>(element1, element2, DPoint3d.Zero, DPoint3d.Zero, 0.0, false);
        }
    }

    internal static class NativeTangentConstruction
    {
        private const int MaxSolutions = 16;

        internal static unsafe T[] Solutions<T>(LinearElement element, LinearElement other, DPoint3d point1, DPoint3d point2, double radius, bool byRadius) where T : LinearElement
        {
            if (element == null)
                throw new ArgumentNullException("element");
            IntPtr[] natives = new IntPtr[MaxSolutions];
            int count;
            fixed (IntPtr* nativesP = natives)
            {
                count = other == null
                    ? CreateTangentArcs(element.GetNativeElement(), point1, point2, radius, byRadius, (IBcLinearEl**)nativesP, MaxSolutions)
                    : CreateTangentLines(element.GetNativeElement(), other.GetNativeElement(), (IBcLinearEl**)nativesP, MaxSolutions);
            }
            GC.KeepAlive(element);
            GC.KeepAlive(other);
            List<T> solutions = new List<T>();
            for (int i = 0; i < count && i < MaxSolutions; i++)
            {
                T solution = ManagedFactory.GetInstance().Make((IBcLinearEl*)natives[i]) as T;
                if (solution != null)
                    solutions.Add(solution);
            }
            return solutions.ToArray();
        }

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private static extern unsafe int CreateTangentArcs(IBcLinearEl* element, DPoint3d point1, DPoint3d point2, double radius, bool byRadius, IBcLinearEl** solutions, int maxSolutions);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private static extern unsafe int CreateTangentLines(IBcLinearEl* element1, IBcLinearEl* element2, IBcLinearEl** solutions, int maxSolutions);
    }
}

namespace Bentley.RalmeNo.LinearGeometry
{
    public partial class ProfileParabolaConstructor
    {
        /// <summary>The vertical parabola through the start, end and thru points (x along, y elevation).</summary>
        public static ProfileParabola createParabolaByEndPtsAndThruPoint(DPoint3d startPoint, DPoint3d endPoint, DPoint3d thruPoint)
        {
            return ProfileParabola.Create3(startPoint, endPoint, thruPoint);
        }

        /// <summary>
        /// The vertical parabola from the start to the end point whose tangents meet at the VPI: it passes through the
        /// midpoint of its tangent polygon (a quarter of each end and half the VPI).
        /// </summary>
        public static ProfileParabola createParabolaByEndPtsAndVpiPoint(DPoint3d startPoint, DPoint3d endPoint, DPoint3d vpi)
        {
            DPoint3d thruPoint = new DPoint3d(0.25 * startPoint.X + 0.5 * vpi.X + 0.25 * endPoint.X,
                0.25 * startPoint.Y + 0.5 * vpi.Y + 0.25 * endPoint.Y, 0.0);
            return ProfileParabola.Create3(startPoint, endPoint, thruPoint);
        }
    }
}
