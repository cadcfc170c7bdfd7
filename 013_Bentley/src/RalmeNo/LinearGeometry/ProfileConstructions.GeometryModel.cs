// Profile constructions the geometry model calls: parabolas and arcs tangent to one or two profile elements (by
// length, radius, K value, through point, end grade), asymmetrical vertical curves, lines tangent to a profile element
// with a length or a grade, and a profile arc through three points. The tangency solver is native (declared without
// bodies below, as the part's other natives); its solutions come back as native elements wrapped by the managed
// factory. A parabola tangent to an element at a known point through another point is computed here.
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>Which of the tangent solutions between two elements is meant: the bulge side or the arc's size.</summary>
    public enum BulgeOrientation
    {
        Left = 0,
        Right = 1,
        Major = 2,
        Minor = 3
    }

    public partial class ProfileParabolaConstructor
    {
        /// <summary>The parabolas with K value <paramref name="k"/> tangent to the element between the start and end points.</summary>
        public static unsafe ProfileParabola[] CreateTangentParabola(ProfileElement element, DPoint3d startPoint, DPoint3d endPoint, double k)
        {
            return NativeProfileConstruction.Solutions<ProfileParabola>(element, null, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateTangentParabolasByPoints(e1, startPoint, endPoint, k, r, n));
        }

        /// <summary>The parabola with its summit (high or low point) at the origin, tangent to the element, through the point.</summary>
        public static unsafe ProfileParabola CreateTangentParabola(ProfileElement element, DPoint3d summit, DPoint3d point)
        {
            return First(NativeProfileConstruction.Solutions<ProfileParabola>(element, null, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateTangentParabolasBySummit(e1, summit, point, r, n)));
        }

        /// <summary>
        /// The parabola tangent to the element at the tangent point (x along, y elevation) that passes through the thru point
        /// there: y = yT + g (x - xT) + c (x - xT)², g the element's grade at xT, c fitted to the thru point.
        /// </summary>
        public static ProfileParabola CreateTangentParabolaByThruPoint(ProfileElement element, DPoint3d tangentPoint, DPoint3d thruPoint)
        {
            double dx = thruPoint.X - tangentPoint.X;
            if (element == null || Math.Abs(dx) < 1.0e-9)
                return null;
            double grade = element.GetSlopeAtX(tangentPoint.X);
            double c = (thruPoint.Y - tangentPoint.Y - grade * dx) / (dx * dx);
            double half = 0.5 * dx;
            DPoint3d middle = new DPoint3d(tangentPoint.X + half, tangentPoint.Y + grade * half + c * half * half, 0.0);
            return dx > 0 ? ProfileParabola.Create3(tangentPoint, thruPoint, middle) : ProfileParabola.Create3(thruPoint, tangentPoint, middle);
        }

        /// <summary>The parabola tangent to the parabola at the given distance from its summit through the thru point.</summary>
        public static ProfileParabola CreateTangentParabolaByThruPoint(ProfileParabola parabola, double distanceFromSummit, DPoint3d thruPoint)
        {
            if (parabola == null)
                return null;
            double x = parabola.SummitPoint.Coordinates.X + distanceFromSummit;
            return CreateTangentParabolaByThruPoint(parabola, new DPoint3d(x, parabola.GetYAtX(x), 0.0), thruPoint);
        }

        /// <summary>The parabolas tangent to the element that pass through the thru point and end at the end point.</summary>
        public static unsafe ProfileParabola[] CreateTangentParabolaArrayByThruPoint(ProfileElement element, DPoint3d thruPoint, DPoint3d endPoint)
        {
            return NativeProfileConstruction.Solutions<ProfileParabola>(element, null, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateTangentParabolasByThruPoint(e1, thruPoint, endPoint, r, n));
        }

        /// <summary>The parabola of the length tangent to both elements, bulging to the given side.</summary>
        public static unsafe ProfileParabola CreateTangentParabolaTwoElementsByLength(ProfileElement element1, ProfileElement element2, double length, BulgeOrientation orientation)
        {
            return First(NativeProfileConstruction.Solutions<ProfileParabola>(element1, element2, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateTangentParabolasTwoElementsByLength(e1, e2, length, (int)orientation, r, n)));
        }

        /// <summary>The parabolas tangent to both elements through the point.</summary>
        public static unsafe ProfileParabola[] CreateTangentParabolaTwoElementsByPoint(ProfileElement element1, ProfileElement element2, DPoint3d thruPoint)
        {
            return NativeProfileConstruction.Solutions<ProfileParabola>(element1, element2, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateTangentParabolasTwoElementsByPoint(e1, e2, thruPoint, r, n));
        }

        /// <summary>The parabolas of the length tangent to both lines.</summary>
        public static unsafe ProfileParabola[] CreateTangentParabolaTwoLinesByLength(ProfileElement line1, ProfileElement line2, double length)
        {
            return NativeProfileConstruction.Solutions<ProfileParabola>(line1, line2, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateTangentParabolasTwoElementsByLength(e1, e2, length, -1, r, n));
        }

        /// <summary>
        /// The asymmetrical vertical curves between the lines of the back and ahead lengths, each a pair of parabolas
        /// (back, ahead): the first solution and the second one (null when there is only one); null when there is none.
        /// </summary>
        public static unsafe Tuple<Tuple<ProfileParabola, ProfileParabola>, Tuple<ProfileParabola, ProfileParabola>> CreateAsymmetrical(ProfileLine line1, ProfileLine line2, double length1, double length2)
        {
            ProfileParabola[] parabolas = NativeProfileConstruction.Solutions<ProfileParabola>(line1, line2, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateAsymmetricalParabolas(e1, e2, length1, length2, r, n));
            if (parabolas.Length < 2)
                return null;
            return Tuple.Create(Tuple.Create(parabolas[0], parabolas[1]),
                parabolas.Length < 4 ? null : Tuple.Create(parabolas[2], parabolas[3]));
        }

        /// <summary>The parabola with its summit at the origin through the point, over the signed length.</summary>
        public static unsafe ProfileParabola CreateParabolaByTwoPtsAndLength(DPoint3d point, DPoint3d summit, double length)
        {
            IBcVLinearEl* parabola = NativeProfileConstruction.CreateParabolaByTwoPointsAndLength(point, summit, length);
            return parabola == null ? null : (ProfileParabola)LinearElement.CreateManagedGeometry((IBcLinearEl*)parabola);
        }

        /// <summary>The parabola tangent to the element that reaches the point with the grade.</summary>
        public static unsafe ProfileParabola CalculateTangentParabola(ProfileElement element, PointAndGrade pointAndGrade)
        {
            IBcVLinearEl* parabola = NativeProfileConstruction.CreateTangentParabolaByPointAndGrade(element.GetNativeVElement(),
                pointAndGrade.Point, pointAndGrade.Grade);
            GC.KeepAlive(element);
            return parabola == null ? null : (ProfileParabola)LinearElement.CreateManagedGeometry((IBcLinearEl*)parabola);
        }

        /// <summary>The summits and tangent points of the parabolas of the radius tangent to the element through the point.</summary>
        public static unsafe SummitAndTangentPoint[] CalculateTangentParabola(ProfileElement element, DPoint3d point, double radius)
        {
            DPoint2d[] summits = new DPoint2d[NativeProfileConstruction.MaxSolutions];
            DPoint2d[] tangentPoints = new DPoint2d[NativeProfileConstruction.MaxSolutions];
            int count;
            fixed (DPoint2d* summitsP = summits)
            fixed (DPoint2d* tangentPointsP = tangentPoints)
                count = NativeProfileConstruction.CalculateTangentParabolas(element.GetNativeVElement(), point, radius, summitsP, tangentPointsP, summits.Length);
            GC.KeepAlive(element);
            var solutions = new List<SummitAndTangentPoint>();
            for (int i = 0; i < count && i < summits.Length; i++)
                solutions.Add(new SummitAndTangentPoint { Summit = summits[i], TangentPoint = tangentPoints[i] });
            return solutions.ToArray();
        }

        private static T First<T>(T[] solutions) where T : class
        {
            return solutions.Length == 0 ? null : solutions[0];
        }
    }

    public partial class ProfileCircularArcConstructor
    {
        /// <summary>The arcs tangent to both elements through the point.</summary>
        public static unsafe ProfileCircularArc[] CreateTangentCircularArcTwoElementsByPoint(ProfileElement element1, ProfileElement element2, DPoint3d thruPoint)
        {
            return NativeProfileConstruction.Solutions<ProfileCircularArc>(element1, element2, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateTangentArcsTwoElementsByPoint(e1, e2, thruPoint, r, n));
        }

        /// <summary>The arc of the length tangent to both elements, bulging to the given side (or the major/minor one).</summary>
        public static unsafe ProfileCircularArc CreateTangentCircularArcTwoElementsByLength(ProfileElement element1, ProfileElement element2, double length, BulgeOrientation orientation)
        {
            ProfileCircularArc[] arcs = NativeProfileConstruction.Solutions<ProfileCircularArc>(element1, element2, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateTangentArcsTwoElementsByLength(e1, e2, length, (int)orientation, r, n));
            return arcs.Length == 0 ? null : arcs[0];
        }

        /// <summary>The arcs of the radius tangent to both elements.</summary>
        public static unsafe ProfileCircularArc[] CreateTangentCircularArcTwoElementsByRadius(ProfileElement element1, ProfileElement element2, double radius)
        {
            return NativeProfileConstruction.Solutions<ProfileCircularArc>(element1, element2, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateTangentArcsTwoElementsByRadius(e1, e2, radius, r, n));
        }

        /// <summary>The arcs of the length tangent to both lines.</summary>
        public static unsafe ProfileCircularArc[] CreateTangentCircularArcTwoLinesByLength(ProfileElement line1, ProfileElement line2, double length)
        {
            return NativeProfileConstruction.Solutions<ProfileCircularArc>(line1, line2, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateTangentArcsTwoElementsByLength(e1, e2, length, -1, r, n));
        }
    }

    public partial class ProfileLineConstructor
    {
        /// <summary>The lines of the signed length tangent to the element that start at the point.</summary>
        public static unsafe ProfileLine[] CreateTangentLineWithLength(ProfileElement element, DPoint3d point, double length)
        {
            return NativeProfileConstruction.Solutions<ProfileLine>(element, null, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateTangentLines(e1, point, length, false, r, n));
        }

        /// <summary>The lines of the grade tangent to the element that end at the point.</summary>
        public static unsafe ProfileLine[] CreateTangentLineWithDirection(ProfileElement element, DPoint3d point, double grade)
        {
            return NativeProfileConstruction.Solutions<ProfileLine>(element, null, (e1, e2, r, n) =>
                NativeProfileConstruction.CreateTangentLines(e1, point, grade, true, r, n));
        }
    }

    public unsafe partial class ProfileCircularArc
    {
        /// <summary>The arc from the start point to the end point through the thru point.</summary>
        public ProfileCircularArc(DPoint3d startPoint, DPoint3d endPoint, DPoint3d thruPoint)
            : this(NativeProfileConstruction.CreateProfileArcByThreePoints(startPoint, endPoint, thruPoint))
        {
        }

        /// <summary>The arc from the start point to the end point through the thru point.</summary>
        public static ProfileCircularArc CreateByStartPointEndPointThruPoint(DPoint3d startPoint, DPoint3d endPoint, DPoint3d thruPoint)
        {
            return Wrap(NativeProfileConstruction.CreateProfileArcByThreePoints(startPoint, endPoint, thruPoint));
        }
    }

    internal static unsafe class NativeProfileConstruction
    {
        internal const int MaxSolutions = 16;

        internal delegate int Solver(IBcVLinearEl* element1, IBcVLinearEl* element2, IBcVLinearEl** results, int maxCount);

        internal static T[] Solutions<T>(ProfileElement element1, ProfileElement element2, Solver solve) where T : LinearElement
        {
            if (element1 == null)
                throw new ArgumentNullException("element1");
            IntPtr[] natives = new IntPtr[MaxSolutions];
            int count;
            fixed (IntPtr* nativesP = natives)
                count = solve(element1.GetNativeVElement(), element2 == null ? null : element2.GetNativeVElement(), (IBcVLinearEl**)nativesP, MaxSolutions);
            GC.KeepAlive(element1);
            GC.KeepAlive(element2);
            var solutions = new List<T>();
            for (int i = 0; i < count && i < MaxSolutions; i++)
            {
                T solution = LinearElement.CreateManagedGeometry((IBcLinearEl*)natives[i]) as T;
                if (solution != null)
                    solutions.Add(solution);
            }
            return solutions.ToArray();
        }

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int CreateTangentParabolasByPoints(IBcVLinearEl* element, DPoint3d startPoint, DPoint3d endPoint, double k, IBcVLinearEl** results, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int CreateTangentParabolasBySummit(IBcVLinearEl* element, DPoint3d summit, DPoint3d point, IBcVLinearEl** results, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int CreateTangentParabolasByThruPoint(IBcVLinearEl* element, DPoint3d thruPoint, DPoint3d endPoint, IBcVLinearEl** results, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int CreateTangentParabolasTwoElementsByLength(IBcVLinearEl* element1, IBcVLinearEl* element2, double length, int orientation, IBcVLinearEl** results, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int CreateTangentParabolasTwoElementsByPoint(IBcVLinearEl* element1, IBcVLinearEl* element2, DPoint3d thruPoint, IBcVLinearEl** results, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int CreateAsymmetricalParabolas(IBcVLinearEl* line1, IBcVLinearEl* line2, double length1, double length2, IBcVLinearEl** results, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern IBcVLinearEl* CreateParabolaByTwoPointsAndLength(DPoint3d point, DPoint3d summit, double length);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern IBcVLinearEl* CreateTangentParabolaByPointAndGrade(IBcVLinearEl* element, DPoint2d point, double grade);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int CalculateTangentParabolas(IBcVLinearEl* element, DPoint3d point, double radius, DPoint2d* summits, DPoint2d* tangentPoints, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int CreateTangentArcsTwoElementsByPoint(IBcVLinearEl* element1, IBcVLinearEl* element2, DPoint3d thruPoint, IBcVLinearEl** results, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int CreateTangentArcsTwoElementsByLength(IBcVLinearEl* element1, IBcVLinearEl* element2, double length, int orientation, IBcVLinearEl** results, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int CreateTangentArcsTwoElementsByRadius(IBcVLinearEl* element1, IBcVLinearEl* element2, double radius, IBcVLinearEl** results, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int CreateTangentLines(IBcVLinearEl* element, DPoint3d point, double value, bool valueIsGrade, IBcVLinearEl** results, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern IBcVLinearCircle* CreateProfileArcByThreePoints(DPoint3d startPoint, DPoint3d endPoint, DPoint3d thruPoint);
    }
}
