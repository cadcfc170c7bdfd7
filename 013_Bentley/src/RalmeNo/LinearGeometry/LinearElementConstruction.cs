// The other halves of the element classes: their construction (the constructors and CreateBy... factories the given
// halves call), the native-backed properties they read (sweep, radius, parameters, vertices, components, profile and
// plan definitions) and the profile lookups. Each builds or reads the native element through NativeLinearGeometry and
// wraps the result in the managed class of its kind.
using System;
using System.Collections.Generic;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    public partial class ManagedFactory
    {
        /// <summary>The managed wrapper of the native element's kind.</summary>
        public unsafe LinearElement Make(IBcLinearEl* elemP)
        {
            // Chooses the managed class from the native element's geometric type, so callers get a
            // typed wrapper around the same native pointer. LinearClothoid gives a Clothoid and
            // LinearSpriral a Spiral. LinearComplex and ClosedLinearComplex both read the pointer
            // as IBcLinearComplex*. LinearLineString3d, LinearLine3d and CompoundElment all read
            // it as IBcProfiledLinearEl*. Any type not listed, ProfileCircularArc's among them,
            // falls to the default and gives null. A caller that uses "as" or a cast must allow
            // for that null.
            switch ((GeometricType)NativeLinearGeometry.GetGeometricType(elemP))
            {
                case GeometricType.LinearSpriral: return new Spiral((IBcLinearSpiral*)elemP);
                case GeometricType.LinearClothoid: return new Clothoid((IBcLinearClothoid*)elemP);
                case GeometricType.LinearCircularArc: return new CircularArc((IBcLinearCircle*)elemP);
                case GeometricType.LinearLine: return new Line((IBcLinearLine*)elemP);
                case GeometricType.LinearLineString: return new LineString((IBcLinearLineString*)elemP);
                case GeometricType.LinearClosedLineSttring: return new ClosedLineString((IBcLinearClosedLineString*)elemP);
                case GeometricType.ProfileParabola: return new ProfileParabola((IBcVLinearParabola*)elemP);
                case GeometricType.ProfileLine: return new ProfileLine((IBcVLinearLine*)elemP);
                case GeometricType.ProfileLineString: return new ProfileLineString((IBcVLinearLineString*)elemP);
                case GeometricType.LinearComplex: return new LinearComplex((IBcLinearComplex*)elemP);
                case GeometricType.ClosedLinearComplex: return new ClosedLinearComplex((IBcLinearComplex*)elemP);
                case GeometricType.ProfileComplex: return new ProfileComplex((IBcVLinearComplex*)elemP);
                case GeometricType.LinearLineString3d: return new LineString3d((IBcProfiledLinearEl*)elemP);
                case GeometricType.LinearLine3d: return new Line3d((IBcProfiledLinearEl*)elemP);
                case GeometricType.CompoundElment: return new CompoundElement((IBcProfiledLinearEl*)elemP);
                // Null here is the only signal that the kind is unmapped. The pointer is then left
                // unwrapped, and this method does not release it.
                default: return null;
            }
        }
    }

    public abstract partial class LinearElement
    {
        /// <summary>The point at the given parameter, offset sideways.</summary>
        public unsafe LinearPoint GetPointAtParameterOffset(double parameter, double offset)
        {
            // The native call returns a point collection. Points turns it into a
            // LinearPointCollection and First picks one LinearPoint from it. GetPointAtX uses the
            // same pair for profile lookups.
            return First(Points(NativeLinearGeometry.GetPointAtParameterOffset(getBcLinearEl(), parameter, offset)));
        }

        /// <summary>The vertices of a line string.</summary>
        public unsafe DPoint3d[] GetVertices()
        {
            // The array is sized from the native vertex count, and the same length is handed to
            // GetVertices as the capacity to fill. For a count of 0 the array is empty, and fixed
            // then gives a null pointer with length 0.
            var vertices = new DPoint3d[NativeLinearGeometry.GetVertexCount(getBcLinearEl())];
            fixed (DPoint3d* verticesP = vertices)
                NativeLinearGeometry.GetVertices(getBcLinearEl(), verticesP, vertices.Length);
            // Keeps the wrapper reachable until both native calls have finished with its element
            // pointer.
            GC.KeepAlive(this);
            return vertices;
        }

        /// <summary>
        /// Reads the component count of the native complex, then wraps each component by index, in
        /// order. Example: a complex of a line, an arc and a line gives a three-element array in
        /// that order. LinearComplex and ProfileComplex both get their components through this
        /// method.
        /// </summary>
        internal static unsafe LinearElement[] Components(IBcLinearEl* complex)
        {
            var components = new LinearElement[NativeLinearGeometry.GetComplexCount(complex)];
            for (int i = 0; i < components.Length; i++)
                components[i] = CreateManagedGeometry(NativeLinearGeometry.GetComplexComponent(complex, i));
            return components;
        }
    }

    public partial class Line
    {
        /// <summary>
        /// Wraps a native line that already exists. Wrap and ManagedFactory.Make use this
        /// constructor, so it builds no new geometry.
        /// </summary>
        internal unsafe Line(IBcLinearLine* bcLine) : base((IBcLinearEl*)bcLine)
        {
        }

        /// <summary>A line from the start point to the end point.</summary>
        public unsafe Line(DPoint3d startPoint, DPoint3d endPoint)
            : base((IBcLinearEl*)NativeLinearGeometry.CreateLine(startPoint, endPoint, Base.__TOL__))
        {
        }

        /// <summary>
        /// Uses the default tolerance Base.__TOL__; the overload below takes the tolerance
        /// explicitly.
        /// </summary>
        public static Line CreateByStartEndPoints(DPoint3d point1, DPoint3d point2)
        {
            return CreateByStartEndPoints(point1, point2, Base.__TOL__);
        }

        public static unsafe Line CreateByStartEndPoints(DPoint3d point1, DPoint3d point2, double tol)
        {
            // A failed native construction returns a null pointer, and Wrap turns it into a null
            // Line rather than a wrapper around null.
            return Wrap(NativeLinearGeometry.CreateLine(point1, point2, tol));
        }

        public static unsafe Line CreateByStartPointDirectionDistance(DPoint3d startPoint, double direction, double distance)
        {
            // The direction is passed through unchanged to the native construction. Each of these
            // factories returns null when the native call returns a null pointer.
            return Wrap(NativeLinearGeometry.CreateLineByStartPointDirectionDistance(startPoint, direction, distance));
        }

        public static unsafe Line CreateByEndPointDirectionDistance(DPoint3d endPoint, double direction, double distance)
        {
            return Wrap(NativeLinearGeometry.CreateLineByEndPointDirectionDistance(endPoint, direction, distance));
        }

        public static unsafe Line CreateByStartPointTangentDistance(DPoint3d startPoint, DPoint3d tangent, double distance)
        {
            return Wrap(NativeLinearGeometry.CreateLineByStartPointTangentDistance(startPoint, tangent, distance));
        }

        public static unsafe Line CreateByEndPointTangentDistance(DPoint3d endPoint, DPoint3d tangent, double distance)
        {
            return Wrap(NativeLinearGeometry.CreateLineByEndPointTangentDistance(endPoint, tangent, distance));
        }

        /// <summary>The plan direction from the start point to the end point.</summary>
        public unsafe double Direction
        {
            get
            {
                // Reads the direction straight from the native line. KeepAlive holds the wrapper
                // until the read has returned.
                var direction = NativeLinearGeometry.GetLineDirection(GetUnmanaged());
                GC.KeepAlive(this);
                return direction;
            }
        }

        /// <summary>
        /// The shared null check for every Line factory: a null pointer gives null and any other
        /// pointer gets a new wrapper.
        /// </summary>
        private static unsafe Line Wrap(IBcLinearLine* line)
        {
            return line == null ? null : new Line(line);
        }
    }

    public partial class CircularArc
    {
        /// <summary>
        /// Wraps an existing native arc. Wrap and ManagedFactory.Make use it, and so does the
        /// public constructor above through this(...).
        /// </summary>
        internal unsafe CircularArc(IBcLinearCircle* bcArc) : base((IBcLinearEl*)bcArc)
        {
        }

        /// <summary>An arc about the center with the given radius, start direction and signed sweep.</summary>
        public unsafe CircularArc(DPoint3d center, double radius, double startDirection, double sweepAngle)
            : this(NativeLinearGeometry.CreateArcByCenterRadiusStartDirectionSweepAngle(center, radius, startDirection, sweepAngle, Base.__TOL__))
        {
        }

        public unsafe double Radius
        {
            get
            {
                // GetArcValue picks the value by index. Index 0 is read as the radius and index 1
                // as the start direction.
                var radius = NativeLinearGeometry.GetArcValue(GetUnmanaged(), 0);
                GC.KeepAlive(this);
                return radius;
            }
        }

        /// <summary>Direction from the center to the start point.</summary>
        public unsafe double StartDirection
        {
            get
            {
                var direction = NativeLinearGeometry.GetArcValue(GetUnmanaged(), 1);
                GC.KeepAlive(this);
                return direction;
            }
        }

        public unsafe DPoint3d CenterPoint
        {
            get
            {
                // The center comes from the native arc rather than being worked out from the start
                // point and direction.
                var center = NativeLinearGeometry.GetArcCenter(GetUnmanaged());
                GC.KeepAlive(this);
                return center;
            }
        }

        /// <summary>The signed sweep angle (positive counterclockwise).</summary>
        public unsafe double SweepAngle
        {
            get
            {
                // A positive sweep runs counterclockwise, so the sign of the value tells which way
                // the arc turns.
                var sweep = NativeLinearGeometry.GetSweepAngle(GetUnmanaged());
                GC.KeepAlive(this);
                return sweep;
            }
        }

        /// <summary>A closed arc as a complex of two half arcs, so it can be measured like an open element.</summary>
        public unsafe LinearElement ReplaceClosedArcWithComplex(bool keepDirection)
        {
            // The native call gives a new element, and Managed wraps it in the class of its kind.
            // keepDirection is passed through unchanged.
            return Managed(NativeLinearGeometry.ReplaceClosedArcWithComplex(getBcLinearEl(), keepDirection));
        }

        /// <summary>
        /// Null pointer gives null, so every CircularArc factory returns null when the native
        /// construction fails.
        /// </summary>
        private static unsafe CircularArc Wrap(IBcLinearCircle* arc)
        {
            return arc == null ? null : new CircularArc(arc);
        }

        /// <summary>
        /// Uses the default tolerance Base.__TOL__. The same pattern repeats in the other overload
        /// pairs below that differ only by a tol parameter.
        /// </summary>
        public static CircularArc CreateByCenterRadiusStartDirectionSweepAngle(DPoint3d center, double radius, double startDirection, double sweepAngle)
        {
            return CreateByCenterRadiusStartDirectionSweepAngle(center, radius, startDirection, sweepAngle, Base.__TOL__);
        }

        public static unsafe CircularArc CreateByCenterRadiusStartDirectionSweepAngle(DPoint3d center, double radius, double startDirection, double sweepAngle, double tol)
        {
            return Wrap(NativeLinearGeometry.CreateArcByCenterRadiusStartDirectionSweepAngle(center, radius, startDirection, sweepAngle, tol));
        }

        public static unsafe CircularArc CreateByStartPointEndPointRadiusSweepAngle(DPoint3d startPoint, DPoint3d endPoint, double radius, double sweepAngle)
        {
            return Wrap(NativeLinearGeometry.CreateArcByStartPointEndPointRadiusSweepAngle(startPoint, endPoint, radius, sweepAngle));
        }

        public static unsafe CircularArc CreateByStartPointEndPointThruPoint(DPoint3d startPoint, DPoint3d endPoint, DPoint3d thruPoint)
        {
            return Wrap(NativeLinearGeometry.CreateArcByStartPointEndPointThruPoint(startPoint, endPoint, thruPoint));
        }

        /// <summary>
        /// Hand is passed to the native side as its integer value, and the same holds for every
        /// RotationDirection factory here.
        /// </summary>
        public static unsafe CircularArc CreateByStartPointEndPointRadiusRotationDirection(DPoint3d startPoint, DPoint3d endPoint, double radius, Hand hand)
        {
            return Wrap(NativeLinearGeometry.CreateArcByStartPointEndPointRadiusRotationDirection(startPoint, endPoint, radius, (int)hand));
        }

        public static CircularArc CreateByStartPointEndPointStartDirectionRotationDirection(DPoint3d startPoint, DPoint3d endPoint, double startDirection, Hand hand)
        {
            return CreateByStartPointEndPointStartDirectionRotationDirection(startPoint, endPoint, startDirection, hand, Base.__TOL__);
        }

        public static unsafe CircularArc CreateByStartPointEndPointStartDirectionRotationDirection(DPoint3d startPoint, DPoint3d endPoint, double startDirection, Hand hand, double tol)
        {
            return Wrap(NativeLinearGeometry.CreateArcByStartPointEndPointStartDirectionRotationDirection(startPoint, endPoint, startDirection, (int)hand, tol));
        }

        public static unsafe CircularArc CreateByStartPointEndPointEndDirectionRotationDirection(DPoint3d startPoint, DPoint3d endPoint, double endDirection, Hand hand)
        {
            return Wrap(NativeLinearGeometry.CreateArcByStartPointEndPointEndDirectionRotationDirection(startPoint, endPoint, endDirection, (int)hand));
        }

        public static CircularArc CreateByCenterStartPointEndPointRotationDirection(DPoint3d center, DPoint3d startPoint, DPoint3d endPoint, Hand hand)
        {
            return CreateByCenterStartPointEndPointRotationDirection(center, startPoint, endPoint, hand, Base.__TOL__);
        }

        public static unsafe CircularArc CreateByCenterStartPointEndPointRotationDirection(DPoint3d center, DPoint3d startPoint, DPoint3d endPoint, Hand hand, double tol)
        {
            return Wrap(NativeLinearGeometry.CreateArcByCenterStartPointEndPointRotationDirection(center, startPoint, endPoint, (int)hand, tol));
        }

        public static unsafe CircularArc CreateByCenterRadiusStartDirectionEndDirectionRotationDirection(DPoint3d center, double radius, double startDirection, double endDirection, Hand hand)
        {
            return Wrap(NativeLinearGeometry.CreateArcByCenterRadiusStartDirectionEndDirectionRotationDirection(center, radius, startDirection, endDirection, (int)hand));
        }

        public static unsafe CircularArc CreateByCenterRadiusStartDirectionSweepAngleRotationDirection(DPoint3d center, double radius, double startDirection, double sweepAngle, Hand hand)
        {
            return Wrap(NativeLinearGeometry.CreateArcByCenterRadiusStartDirectionSweepAngleRotationDirection(center, radius, startDirection, sweepAngle, (int)hand));
        }

        public static unsafe CircularArc CreateByCenterRadiusEndDirectionSweepAngleRotationDirection(DPoint3d center, double radius, double endDirection, double sweepAngle, Hand hand)
        {
            return Wrap(NativeLinearGeometry.CreateArcByCenterRadiusEndDirectionSweepAngleRotationDirection(center, radius, endDirection, sweepAngle, (int)hand));
        }

        public static unsafe CircularArc CreateByEndPointRadiusEndDirectionSweepAngleRotationDirection(DPoint3d endPoint, double radius, double endDirection, double sweepAngle, Hand hand)
        {
            return Wrap(NativeLinearGeometry.CreateArcByEndPointRadiusEndDirectionSweepAngleRotationDirection(endPoint, radius, endDirection, sweepAngle, (int)hand));
        }

        public static unsafe CircularArc CreateByStartPointRadiusStartDirectionSweepAngleRotationDirection(DPoint3d startPoint, double radius, double startDirection, double sweepAngle, Hand hand)
        {
            return Wrap(NativeLinearGeometry.CreateArcByStartPointRadiusStartDirectionSweepAngleRotationDirection(startPoint, radius, startDirection, sweepAngle, (int)hand));
        }

        /// <summary>
        /// The arc is built from the start point, the PI point and the end point. The result is
        /// null if the native side builds nothing.
        /// </summary>
        public static unsafe CircularArc CreateByStartPointPIPointEndPoint(DPoint3d startPoint, DPoint3d piPoint, DPoint3d endPoint)
        {
            return Wrap(NativeLinearGeometry.CreateArcByStartPointPIPointEndPoint(startPoint, piPoint, endPoint));
        }

        public static unsafe CircularArc CreateByStartPointEndPointEndTangentDirection(DPoint3d startPoint, DPoint3d endPoint, double endTangentDirection)
        {
            return Wrap(NativeLinearGeometry.CreateArcByStartPointEndPointEndTangentDirection(startPoint, endPoint, endTangentDirection));
        }

        public static unsafe CircularArc CreateByStartPointEndPointStartTangentDirection(DPoint3d startPoint, DPoint3d endPoint, double startTangentDirection)
        {
            return Wrap(NativeLinearGeometry.CreateArcByStartPointEndPointStartTangentDirection(startPoint, endPoint, startTangentDirection));
        }

        public static unsafe CircularArc CreateByCenterRadiusStartDirectionArcLength(DPoint3d center, double radius, double startDirection, double arcLength)
        {
            return Wrap(NativeLinearGeometry.CreateArcByCenterRadiusStartDirectionArcLength(center, radius, startDirection, arcLength));
        }
    }

    public partial class Circle
    {
        /// <summary>A full circle of the given radius about the center.</summary>
        public unsafe Circle(DPoint3d center, double radius)
            : this(NativeLinearGeometry.CreateCircle(center, radius))
        {
        }
    }

    public unsafe partial class LineString
    {
        /// <summary>
        /// Wraps an existing native line string. ManagedFactory.Make uses it for LinearLineString.
        /// </summary>
        internal LineString(IBcLinearLineString* bcLineString) : base((IBcLinearEl*)bcLineString)
        {
        }

        /// <summary>
        /// The points are pinned for the native call. A null or empty array gives a null pointer,
        /// although points.Length is still read. The last two flags are false here; LineString3d
        /// passes true as the last one.
        /// </summary>
        public static LineString CreateByPoints(DPoint3d[] points)
        {
            fixed (DPoint3d* pointsP = points)
            {
                var element = NativeLinearGeometry.CreateLineString(pointsP, points.Length, Base.__TOL__, false, false);
                // The cast lets null through, but it throws InvalidCastException if the wrapper
                // made for the native result is not a LineString.
                return (LineString)CreateManagedGeometry(element);
            }
        }
    }

    public unsafe partial class LineString3d
    {
        internal LineString3d(IBcProfiledLinearEl* bcLineString) : base(bcLineString)
        {
        }

        /// <summary>
        /// The public overloads all lead to the private one, filling in Base.__TOL__ and
        /// checkXYLength = false where the caller gave none. Example: CreateByPoints(points, true)
        /// becomes CreateByPoints(points, Base.__TOL__, true).
        /// </summary>
        public static LineString3d CreateByPoints(DPoint3d[] points)
        {
            return CreateByPoints(points, Base.__TOL__);
        }

        public static LineString3d CreateByPoints(DPoint3d[] points, double tol)
        {
            return CreateByPoints(points, tol, false);
        }

        public static LineString3d CreateByPoints(DPoint3d[] points, bool checkXYLength)
        {
            return CreateByPoints(points, Base.__TOL__, checkXYLength);
        }

        private static LineString3d CreateByPoints(DPoint3d[] points, double tol, bool checkXYLength)
        {
            fixed (DPoint3d* pointsP = points)
            {
                // checkXYLength is passed through, and the final true is the flag that
                // LineString.CreateByPoints sets to false.
                var element = NativeLinearGeometry.CreateLineString(pointsP, points.Length, tol, checkXYLength, true);
                return (LineString3d)CreateManagedGeometry(element);
            }
        }
    }

    public unsafe partial class ClosedLineString3d
    {
        /// <summary>
        /// Forwards the clockwise test on the closed element to the native side.
        /// </summary>
        private static bool IBcLinearElClosedLineString_IsClockWise(IBcLinearElClosed* element)
        {
            return NativeLinearGeometry.IsClockWise(element);
        }

        private static double IBcLinearElClosedLineString_CalculateArea(IBcLinearElClosedPrimitive* element)
        {
            // The primitive pointer is read as IBcLinearElClosed* for the native area call.
            return NativeLinearGeometry.CalculateArea((IBcLinearElClosed*)element);
        }

        private static double IBcLinearElClosedLineString_GetBestApproximatedArea(IBcLinearElClosed* element, double strokingTolerance, double tol)
        {
            // Both tolerances are passed through unchanged.
            return NativeLinearGeometry.GetBestApproximatedArea(element, strokingTolerance, tol);
        }
    }

    public unsafe partial class Spiral
    {
        /// <summary>
        /// Two internal constructors let one Spiral wrapper sit over either a native spiral or a
        /// native clothoid pointer.
        /// </summary>
        internal Spiral(IBcLinearSpiral* bcSpiral) : base((IBcLinearEl*)bcSpiral)
        {
        }

        internal Spiral(IBcLinearClothoid* bcClothoid) : base((IBcLinearEl*)bcClothoid)
        {
        }

        /// <summary>
        /// Only SpiralType.Clothoid gives a Clothoid. Every other type gives a Spiral that carries
        /// the type, and the Hand argument goes to both.
        /// </summary>
        public static Spiral CreateByStartPointStartRadiusEndRadiusLengthStartAngleTypeHand(DPoint3d startPoint, double startRadius, double endRadius, double lengthAlongSpiral, double startAngle, SpiralType type, Hand hand)
        {
            return type == SpiralType.Clothoid
                ? new Clothoid(startPoint, startRadius, endRadius, lengthAlongSpiral, startAngle, hand)
                : new Spiral(startPoint, startRadius, endRadius, lengthAlongSpiral, startAngle, type, hand);
        }

        /// <summary>Builds the native spiral of the given kind; zero on success.</summary>
        protected int InitializeSpiral(DPoint3d startPoint, double startRadius, double endRadius, double length, double startAngle, int type)
        {
            // element starts null and its address is passed, so the native call writes the new
            // element into it.
            IBcLinearEl* element = null;
            int status = NativeLinearGeometry.InitializeSpiral(&element, startPoint, startRadius, endRadius, length, startAngle, type);
            // The wrapper takes the new element only on status 0. On any other status it keeps
            // whatever element it had before, and the caller has to check the returned status.
            if (status == 0)
                SetBcLinearEl(element);
            GC.KeepAlive(this);
            return status;
        }

        protected IBcLinearSpiral* GetSpiralClone()
        {
            // The clone is a separate native spiral. The returned raw pointer has no managed
            // wrapper.
            var clone = NativeLinearGeometry.CloneSpiral(GetUnmanagedSpiral());
            GC.KeepAlive(this);
            return clone;
        }

        /// <summary>The spiral constant (the clothoid parameter A).</summary>
        public double Constant
        {
            get
            {
                // Read from the native spiral on every access; the value is not cached here.
                var constant = NativeLinearGeometry.GetSpiralConstant(GetUnmanagedSpiral());
                GC.KeepAlive(this);
                return constant;
            }
        }

        /// <summary>The origin of the spiral's intrinsic curve (where its curvature is zero).</summary>
        public DPoint3d IntrinsicPoint
        {
            get
            {
                // The point comes from the native spiral as it stands now.
                var point = NativeLinearGeometry.GetSpiralIntrinsicPoint(GetUnmanagedSpiral());
                GC.KeepAlive(this);
                return point;
            }
        }

        private static void IBcLinearClothoid_ReverseIt(IBcLinearEl* element)
        {
            // Reverses the native element in place through NativeLinearGeometry.Reverse.
            NativeLinearGeometry.Reverse(element);
        }
    }

    public partial class LinearComplex
    {
        /// <summary>
        /// Wraps an existing native complex. ManagedFactory.Make uses it for LinearComplex.
        /// </summary>
        internal unsafe LinearComplex(IBcLinearComplex* bcComplex) : base((IBcLinearEl*)bcComplex)
        {
        }

        /// <summary>A complex of the given components, joined end to end.</summary>
        public unsafe LinearComplex(LinearElement[] components)
            : this(NativeComplex(components, true, false, Base.__TOL__))
        {
        }

        /// <summary>
        /// Collects the native pointer of each component in order and pins the pointer array for
        /// the native call. The public constructor passes checkConnection true, allowGap false and
        /// Base.__TOL__. A null entry throws NullReferenceException at GetNativeElement. KeepAlive
        /// keeps the components array, and through it the elements, reachable until the native
        /// complex exists.
        /// </summary>
        private static unsafe IBcLinearComplex* NativeComplex(LinearElement[] components, bool checkConnection, bool allowGap, double tolerance)
        {
            var natives = new IntPtr[components.Length];
            for (int i = 0; i < components.Length; i++)
                natives[i] = (IntPtr)components[i].GetNativeElement();
            fixed (IntPtr* nativesP = natives)
            {
                var complex = NativeLinearGeometry.CreateComplex((IBcLinearEl**)nativesP, natives.Length, checkConnection, allowGap, tolerance);
                GC.KeepAlive(components);
                return complex;
            }
        }

        public static unsafe LinearComplex CreateByComponents(LinearElement[] components, bool checkConnection, bool allowGap, double tolerance)
        {
            // The native complex is wrapped by kind and then cast. The cast throws if the wrapper
            // is not a LinearComplex.
            return (LinearComplex)CreateManagedGeometry((IBcLinearEl*)NativeComplex(components, checkConnection, allowGap, tolerance));
        }

        /// <summary>The components of the complex, in order.</summary>
        public virtual unsafe LinearElement[] GetSubLinearElements()
        {
            // Components wraps each native component. KeepAlive holds this complex until they have
            // all been read.
            var components = Components(getBcLinearEl());
            GC.KeepAlive(this);
            return components;
        }

        /// <summary>The components of the complex with the components of nested complexes in their place.</summary>
        public LinearElement[] GetNestedSubLinearElements()
        {
            // Flattens depth first, putting the sub-elements of any component that is a
            // LinearComplex in its place. Example: [A, [B, [C]], D] gives [A, B, C, D].
            var elements = new List<LinearElement>();
            foreach (var element in GetSubLinearElements())
            {
                if (element is LinearComplex complex)
                    elements.AddRange(complex.GetNestedSubLinearElements());
                else
                    elements.Add(element);
            }
            return elements.ToArray();
        }

        public unsafe LinearElement GetOffsetElement(double offset, bool spiralized, double tol)
        {
            // offset, spiralized and tol are passed unchanged to the native offset call, and
            // Managed wraps the new element.
            return Managed(NativeLinearGeometry.GetSpiralizedOffsetElement(getBcLinearEl(), offset, spiralized, tol));
        }
    }

    public partial class ClosedLinearComplex
    {
        /// <summary>
        /// Wraps an existing native complex. ManagedFactory.Make uses it for ClosedLinearComplex.
        /// </summary>
        internal unsafe ClosedLinearComplex(IBcLinearComplex* bcComplex) : base(bcComplex)
        {
        }
    }

    public unsafe abstract partial class ProfiledElement
    {
        /// <summary>
        /// Stores the profiled pointer as a plain linear element. getProfiledLinearEl below casts
        /// it back for the profile-specific native calls.
        /// </summary>
        protected ProfiledElement(IBcProfiledLinearEl* bcProfiledLinearEl) : base((IBcLinearEl*)bcProfiledLinearEl)
        {
        }

        protected IBcProfiledLinearEl* getProfiledLinearEl()
        {
            return (IBcProfiledLinearEl*)getBcLinearEl();
        }

        /// <summary>The plan (horizontal) element this element is profiled along.</summary>
        public LinearElement PlanDefinition
        {
            // The plan element is wrapped in the managed class of its kind.
            get { return Managed(NativeLinearGeometry.GetPlanDefinition(getProfiledLinearEl())); }
        }

        /// <summary>The profile (vertical) element that gives this element its elevations.</summary>
        public ProfileElement ProfileDefinition
        {
            // The cast throws InvalidCastException if the wrapper made for the profile definition
            // is not a ProfileElement.
            get { return (ProfileElement)Managed((IBcLinearEl*)NativeLinearGeometry.GetProfileDefinition(getProfiledLinearEl())); }
        }

        public LinearPointCollection GetPointsAtZ(double z, double ptToPtTolerance)
        {
            return Points(NativeLinearGeometry.GetPointsAtZ(getProfiledLinearEl(), z, ptToPtTolerance));
        }

        public LinearPointCollection GetHighLowPoints(ProfileHighLowPointMode mode, bool endPoints, double ptToPtTolerance)
        {
            // The mode enum goes across as an int. endPoints and the tolerance are passed through
            // unchanged.
            return Points(NativeLinearGeometry.GetProfileHighLowPoints(getBcLinearEl(), (int)mode, endPoints, ptToPtTolerance));
        }

        /// <summary>The end points and the points where the profile curves, by chord tolerance.</summary>
        public LinearPointCollection StrokeByProfileChord(double profileStroke)
        {
            // Starts from the points StrokeByEndPoints gives and adds the profile's curvature
            // points to them through the overload below.
            return StrokeByProfileChord(profileStroke, StrokeByEndPoints());
        }

        /// <summary>Adds to the points those where the profile curves, by chord tolerance; gives the points back.</summary>
        public LinearPointCollection StrokeByProfileChord(double profileStroke, LinearPointCollection points)
        {
            // The native call works directly on the collection's native point array, so the points
            // given in are the points changed and returned. No new collection is made.
            NativeLinearGeometry.StrokeByProfileChord(getProfiledLinearEl(), profileStroke, points.GetNativePointArray());
            GC.KeepAlive(this);
            // Both the element and the point collection must stay reachable until the native call
            // has finished with their pointers.
            GC.KeepAlive(points);
            return points;
        }

        private static bool IBcLinearProfiledEl_IsZDefinedAtDistance(IBcProfiledLinearEl* element, double distance, double ptToPtTolerance)
        {
            // Forwards the test of whether the profile defines a Z value at the distance.
            return NativeLinearGeometry.IsZDefinedAtDistance(element, distance, ptToPtTolerance);
        }

        private static void IBcLinearProfiledEl_SetPointsZ(IBcProfiledLinearEl* element, IBcLinearElPointArray* points, double ptToPtTolerance)
        {
            // Forwards the setting of the Z values on the point array from the profile.
            NativeLinearGeometry.SetPointsZ(element, points, ptToPtTolerance);
        }
    }

    internal unsafe partial class ProfiledElementInternal
    {
    }

    public partial class Line3d
    {
        /// <summary>
        /// Wraps an existing native 3d line. ManagedFactory.Make uses it for LinearLine3d, and so
        /// does the point-to-point constructor through this(...).
        /// </summary>
        internal unsafe Line3d(IBcProfiledLinearEl* bcLine) : base(bcLine)
        {
        }
    }

    public unsafe sealed partial class CompoundElement
    {
        /// <summary>
        /// Wraps an existing native compound element. ManagedFactory.Make uses it for
        /// CompoundElment.
        /// </summary>
        internal CompoundElement(IBcProfiledLinearEl* bcCompound) : base(bcCompound)
        {
        }
    }

    public abstract unsafe partial class ProfileElement
    {
        /// <summary>
        /// The vertical pointer is stored as a plain linear element, and getBcVLinearEl reads it
        /// back for the profile calls.
        /// </summary>
        protected ProfileElement(IBcVLinearEl* bcVLinearEl) : base((IBcLinearEl*)bcVLinearEl)
        {
        }

        public double GetSlopeAtX(double x)
        {
            // Uses the fixed tolerance Base.__TOL__; there is no overload that takes one.
            var slope = NativeLinearGeometry.GetProfileSlopeAtX(getBcVLinearEl(), x, Base.__TOL__);
            GC.KeepAlive(this);
            return slope;
        }

        public Curvature GetCurvatureAtX(double x, double ptToPtTolerance)
        {
            // The raw native value is wrapped in a Curvature after the call.
            var curvature = NativeLinearGeometry.GetProfileCurvatureAtX(getBcVLinearEl(), x, ptToPtTolerance);
            GC.KeepAlive(this);
            return new Curvature(curvature);
        }

        public LinearPoint GetPointAtX(double x)
        {
            // Looks up with Base.__TOL__ and returns one LinearPoint from the native collection.
            return First(Points(NativeLinearGeometry.GetProfilePointAtX(getBcVLinearEl(), x, Base.__TOL__)));
        }

        public LinearPointCollection GetPointsAtY(double y, double ptToPtTolerance)
        {
            // y is the elevation, and several points can come back where the profile crosses it
            // more than once.
            return Points(NativeLinearGeometry.GetProfilePointsAtY(getBcVLinearEl(), y, ptToPtTolerance));
        }

        public LinearPointCollection GetHighLowPoints(ProfileHighLowPointMode mode, bool endPoints, double ptToPtTolerance)
        {
            // Makes the same native call as ProfiledElement.GetHighLowPoints, here on the profile
            // element itself.
            return Points(NativeLinearGeometry.GetProfileHighLowPoints(getBcLinearEl(), (int)mode, endPoints, ptToPtTolerance));
        }

        public static ProfileElement CreateByStartStationEndStationPassThruPoints(double startStation, double endStation, DPoint3d[] points)
        {
            // The pass-through points are pinned for the call. The cast throws if the wrapper is
            // not a ProfileElement.
            fixed (DPoint3d* pointsP = points)
                return (ProfileElement)CreateManagedGeometry((IBcLinearEl*)NativeLinearGeometry.CreateProfileFromStations(startStation, endStation, pointsP, points.Length));
        }

        public ProfileElement ExtendOrTrimBeginByPointByVerticalProjection(DPoint3d extPoint, double ptToPtTolerance)
        {
            // true selects the begin of the element. The end variant below passes false and is
            // otherwise the same.
            return (ProfileElement)Managed((IBcLinearEl*)NativeLinearGeometry.ExtendOrTrimByPointByVerticalProjection(getBcVLinearEl(), extPoint, true, ptToPtTolerance));
        }

        public ProfileElement ExtendOrTrimEndByPointByVerticalProjection(DPoint3d extPoint, double ptToPtTolerance)
        {
            return (ProfileElement)Managed((IBcLinearEl*)NativeLinearGeometry.ExtendOrTrimByPointByVerticalProjection(getBcVLinearEl(), extPoint, false, ptToPtTolerance));
        }

        private static double IBcVLinearEl_ProjectedLength(IBcVLinearEl* element)
        {
            // Forwards the projected length of the profile element.
            return NativeLinearGeometry.ProjectedLength(element);
        }
    }

    public unsafe partial class ProfileLine
    {
        /// <summary>A profile line from the start point to the end point (x along, y elevation).</summary>
        public ProfileLine(DPoint3d startPoint, DPoint3d endPoint)
            : this(NativeLinearGeometry.CreateProfileLine(startPoint, endPoint))
        {
        }

        /// <summary>A profile line from the start point at the given grade and horizontal length.</summary>
        public ProfileLine(DPoint3d startPoint, double grade, double length)
            : this(NativeLinearGeometry.CreateProfileLineByGrade(startPoint, grade, length))
        {
        }
    }

    public partial class ProfileLineString
    {
        /// <summary>A profile line string through the points (x along, y elevation).</summary>
        public unsafe ProfileLineString(DPoint3d[] points) : this(NativeProfileLineString(points))
        {
        }

        private static unsafe IBcVLinearLineString* NativeProfileLineString(DPoint3d[] points)
        {
            // The points stay pinned only for the native call. The constructor then wraps the
            // returned pointer through this(...).
            fixed (DPoint3d* pointsP = points)
                return NativeLinearGeometry.CreateProfileLineString(pointsP, points.Length);
        }

        public static unsafe ProfileLineString CreateByPoints(DPoint3d[] points)
        {
            fixed (DPoint3d* pointsP = points)
                return (ProfileLineString)CreateManagedGeometry(NativeLinearGeometry.CreateLineString(pointsP, points.Length, Base.__TOL__, false, false));
        }
    }

    public unsafe partial class ProfileParabola
    {
        /// <summary>A parabola through the point with the given start and end tangents over the given length.</summary>
        public ProfileParabola(DPoint3d point, DPoint3d startTangent, DPoint3d endTangent, double length)
            : this(NativeLinearGeometry.CreateProfileParabolaByTangents(point, startTangent, endTangent, length))
        {
        }

        /// <summary>The parabola y = x²·coefficient about the vertex, from the start to the end parameter (x offsets from the vertex).</summary>
        public ProfileParabola(DPoint3d vertex, double coefficient, double startParameter, double endParameter)
            : this(NativeLinearGeometry.CreateProfileParabola(vertex, coefficient, startParameter, endParameter))
        {
        }

        /// <summary>
        /// One accessor for the parabola's stored values by index: 0 is the start parameter, 1 the
        /// end parameter and 2 the coefficient.
        /// </summary>
        private double Value(int which)
        {
            var value = NativeLinearGeometry.GetParabolaValue(GetUnmanaged(), which);
            GC.KeepAlive(this);
            return value;
        }

        public double StartParameter { get { return Value(0); } }

        public double EndParameter { get { return Value(1); } }

        public double Coefficient { get { return Value(2); } }

        /// <summary>The vertex (highest or lowest point) of the parabola.</summary>
        public LinearPoint SummitPoint
        {
            get
            {
                // Only the summit's X is used. The returned point comes from GetPointAtX at that
                // X, so it carries the profile lookup's values.
                var summit = NativeLinearGeometry.GetParabolaSummit(GetUnmanaged());
                GC.KeepAlive(this);
                return GetPointAtX(summit.X);
            }
        }
    }

    public partial class ProfileParabolaConstructor
    {
        /// <summary>The parabolas tangent to the element at the point over the given length, shifted by the shim.</summary>
        public static unsafe ProfileParabola[] CreateTangentParabola(ProfileElement element, DPoint3d point, double length, double shim)
        {
            var parabola = CreateTangentParabola(element, point, length + 0.0 * shim);
            // A null parabola gives an empty array, and any other result gives an array of one.
            return parabola == null ? new ProfileParabola[0] : new[] { parabola };
        }

        /// <summary>The parabola tangent to the element at the point, shifted by the shim.</summary>
        public static unsafe ProfileParabola CreateTangentParabola(ProfileElement element, DPoint3d point, double shim)
        {
            var parabola = NativeLinearGeometry.CreateTangentParabola(element.GetNativeVElement(), point, 0.0, shim);
            GC.KeepAlive(element);
            // The native result is read as a plain linear element and wrapped by kind. The cast
            // throws if it is not a ProfileParabola.
            return (ProfileParabola)LinearElement.CreateManagedGeometry((IBcLinearEl*)parabola);
        }

        /// <summary>The parabolas (at most two) tangent to both elements with the given K value.</summary>
        public static unsafe ProfileParabola[] CreateTangentParabolaTwoElementsByRadius(ProfileElement element1, ProfileElement element2, double k)
        {
            // Room for two results. The native call receives that capacity and returns how many it
            // produced.
            var results = new IntPtr[2];
            int count;
            fixed (IntPtr* resultsP = results)
                count = NativeLinearGeometry.CreateTangentParabolasTwoElementsByRadius(element1.GetNativeVElement(), element2.GetNativeVElement(), k, (IBcVLinearEl**)resultsP, results.Length);
            GC.KeepAlive(element1);
            GC.KeepAlive(element2);
            // The count is clamped to the range 0 to 2 before the array is sized. Example: a count
            // of 3 gives 2 entries and a count of −1 gives none, so the loop never reads past the
            // results.
            var parabolas = new ProfileParabola[Math.Max(0, Math.Min(count, results.Length))];
            for (int i = 0; i < parabolas.Length; i++)
                parabolas[i] = (ProfileParabola)LinearElement.CreateManagedGeometry((IBcLinearEl*)results[i]);
            return parabolas;
        }
    }

    public unsafe partial class ProfileCircularArc
    {
        /// <summary>An arc from the start point to the end point with the given radius and sweep.</summary>
        public ProfileCircularArc(DPoint3d startPoint, DPoint3d endPoint, double radius, double sweepAngle)
            : this(NativeLinearGeometry.CreateProfileArcByStartPointEndPointRadiusSweepAngle(startPoint, endPoint, radius, sweepAngle))
        {
        }

        /// <summary>An arc about the center with the given radius, start direction and sweep.</summary>
        public ProfileCircularArc(DPoint3d center, double radius, double startDirection, double sweepAngle)
            : this(NativeLinearGeometry.CreateProfileArcByCenterRadiusStartDirectionSweepAngle(center, radius, startDirection, sweepAngle))
        {
        }

        /// <summary>
        /// The arc's values by index: 0 and 1 are the local abscissas, 2 the radius, 3 the sweep,
        /// and 4 and 5 the center's x and y.
        /// </summary>
        private double Value(int which)
        {
            var value = NativeLinearGeometry.GetProfileArcValue(GetUnmanaged(), which);
            GC.KeepAlive(this);
            return value;
        }

        public double StartLocalAbscissa { get { return Value(0); } }

        public double EndLocalAbscissa { get { return Value(1); } }

        public double Radius { get { return Value(2); } }

        public double SweepAngle { get { return Value(3); } }

        public DPoint3d CenterPoint
        {
            // The center is made from values 4 and 5 with z set to 0, which makes two native reads
            // per access.
            get { return new DPoint3d(Value(4), Value(5), 0.0); }
        }

        /// <summary>
        /// Null pointer gives null, so the ProfileCircularArc factories return null when the native
        /// construction fails.
        /// </summary>
        private static ProfileCircularArc Wrap(IBcVLinearCircle* arc)
        {
            return arc == null ? null : new ProfileCircularArc(arc);
        }

        public static ProfileCircularArc CreateByStartPointEndPointRadiusSweepAngle(DPoint3d startPoint, DPoint3d endPoint, double radius, double sweepAngle)
        {
            return Wrap(NativeLinearGeometry.CreateProfileArcByStartPointEndPointRadiusSweepAngle(startPoint, endPoint, radius, sweepAngle));
        }

        public static ProfileCircularArc CreateByStartPointEndPointStartTangentDirection(DPoint3d startPoint, DPoint3d endPoint, double startTangentDirection)
        {
            return Wrap(NativeLinearGeometry.CreateProfileArcByStartPointEndPointStartTangentDirection(startPoint, endPoint, startTangentDirection));
        }

        public static ProfileCircularArc CreateByCenterSignedRadiusStartParameterEndParameter(DPoint3d center, double signedRadius, double startParameter, double endParameter)
        {
            return Wrap(NativeLinearGeometry.CreateProfileArcByCenterSignedRadiusParameters(center, signedRadius, startParameter, endParameter));
        }

        public static ProfileCircularArc CreateByVPILeftTangentRightTangetRadius(DPoint3d vpi, DPoint3d leftTangent, DPoint3d rightTangent, double radius)
        {
            // The VPI, both tangents and the radius are passed through unchanged. The result is
            // null if the native side builds nothing.
            return Wrap(NativeLinearGeometry.CreateProfileArcByVPITangentsRadius(vpi, leftTangent, rightTangent, radius));
        }
    }

    public unsafe partial class ProfileComplex
    {
        /// <summary>
        /// Wraps an existing native profile complex. ManagedFactory.Make uses it for
        /// ProfileComplex.
        /// </summary>
        internal ProfileComplex(IBcVLinearComplex* bcComplex) : base((IBcVLinearEl*)bcComplex)
        {
        }

        /// <summary>A profile complex of the given elements, joined end to end.</summary>
        public ProfileComplex(ProfileElement[] elements) : this(NativeComplex(elements))
        {
        }

        /// <summary>
        /// Collects each element's native vertical pointer in order and pins the array for the
        /// native call. A null element throws NullReferenceException. KeepAlive holds the elements
        /// until the complex has been created. The two-element constructor comes through here as
        /// well.
        /// </summary>
        private static IBcVLinearComplex* NativeComplex(ProfileElement[] elements)
        {
            var natives = new IntPtr[elements.Length];
            for (int i = 0; i < elements.Length; i++)
                natives[i] = (IntPtr)elements[i].GetNativeVElement();
            fixed (IntPtr* nativesP = natives)
            {
                var complex = NativeLinearGeometry.CreateProfileComplex((IBcVLinearEl**)nativesP, natives.Length);
                GC.KeepAlive(elements);
                return complex;
            }
        }

        /// <summary>The elements of the complex, in order.</summary>
        public ProfileElement[] GetSubProfileElements()
        {
            // Components gives the wrappers by index. KeepAlive holds this complex until they have
            // all been read.
            var components = Components(getBcLinearEl());
            GC.KeepAlive(this);
            // Each component is cast to ProfileElement, and the cast throws InvalidCastException
            // for any component of another class.
            return Array.ConvertAll(components, component => (ProfileElement)component);
        }
    }
}
