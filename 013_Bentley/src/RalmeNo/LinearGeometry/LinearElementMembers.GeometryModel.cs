// Members of the linear elements the geometry model calls: line string vertices, intersections by index, a
// point collection made of bare points, a point inserted with projection, the projection of one collection on another,
// the matches of distances along (and positions) between two versions of an element, stroking at connection points,
// a complex's curve-set conversion, type and component infos, its sub-element at a parameter, and a text dump of an
// element. What the native geometry engine computes is declared without bodies below, as the part's other natives.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    public unsafe partial class LineString
    {
        public int VerticesCount
        {
            get { return GetVertices().Length; }
        }

        public DPoint3d Vertex(int index)
        {
            return GetVertices()[index];
        }
    }

    public unsafe partial class LinearIntersectionCollection
    {
        [IndexerName("Intersections")]
        public LinearIntersection this[int index] => Item(index);
    }

    public partial class LinearPointCollection
    {
        /// <summary>A copy of the collection's points, on the same element.</summary>
        public unsafe LinearPointCollection(LinearPointCollection other)
            : this(NativeLinearElement.ClonePointArray(other.GetNativePointArray()), other.m_Element)
        {
            GC.KeepAlive(other);
        }

        /// <summary>The projection as the option says, extension allowed, at the kernel's tolerance.</summary>
        public LinearPointProjectionResult Project(LinearPointCollection other, ProjectionBackOption option)
        {
            return Project(other, option, true, Base.__TOL__);
        }

        /// <summary>Adds the point in its place along the collection's element (projected on it).</summary>
        public void InsertPoint(DPoint3d point)
        {
            InsertPoint(point, true);
        }

        /// <summary>The projection of these points on the other collection's polyline and of those back, as the option says.</summary>
        public unsafe LinearPointProjectionResult Project(LinearPointCollection other, ProjectionBackOption option, bool allowExtension, double tolerance)
        {
            IBcLinearElPointArray* onThis;
            IBcLinearElPointArray* onOther;
            bool reversed;
            bool found = NativeLinearElement.ProjectPointArrays(m_linearPointsP, other.GetNativePointArray(), (int)option, allowExtension, tolerance,
                &onThis, &onOther, &reversed);
            GC.KeepAlive(this);
            GC.KeepAlive(other);
            if (!found)
                return null;
            return new LinearPointProjectionResult(new LinearPointCollection(onThis, m_Element), new LinearPointCollection(onOther, other.m_Element), reversed);
        }
    }

    public unsafe partial class LinearIntersectionCollection
    {
        /// <summary>The intersection points (on the first element).</summary>
        public DPoint3d[] GetVertices()
        {
            DPoint3d[] vertices = new DPoint3d[Count];
            for (int i = 0; i < vertices.Length; i++)
                vertices[i] = Item(i).PointOn1.Coordinates;
            return vertices;
        }
    }

    public partial class LinearElementCollection
    {
        /// <summary>The collection's elements, in order.</summary>
        public LinearElement[] CreateLinearElement()
        {
            var elements = new List<LinearElement>();
            foreach (LinearElement element in this)
                elements.Add(element);
            return elements.ToArray();
        }
    }

    public partial class LinearPoint
    {
        /// <summary>The plan normal at the point: the tangent turned a quarter turn to the left.</summary>
        public DVector3d NormalVector
        {
            get { return new DVector3d(-TangentVector.Y, TangentVector.X, 0.0); }
        }
    }

    public unsafe partial class ProfileCircularArc
    {
        /// <summary>The direction from the center to the start point, in [0, 2π).</summary>
        public double StartDirection
        {
            get
            {
                DPoint3d center = CenterPoint, start = StartPoint.Coordinates;
                double direction = Math.Atan2(start.Y - center.Y, start.X - center.X);
                return direction < 0.0 ? direction + 2.0 * Math.PI : direction;
            }
        }
    }

    public abstract partial class LinearElement
    {
        /// <summary>The points by steps of the value (by increment).</summary>
        public LinearPointCollection StrokeByStep(double stepValue)
        {
            return StrokeByStep(stepValue, StrokingByStepMethod.Increment);
        }

        /// <summary>The point at the distance along, on the element.</summary>
        public LinearPoint GetPointAtDistanceOffset(double distance)
        {
            return GetPointAtDistanceOffset(distance, 0.0);
        }

        /// <summary>The centroid, curves stroked at the kernel's tolerance.</summary>
        public DPoint3d GetCentroid()
        {
            return GetCentroid(Base.__TOL__);
        }

        /// <summary>The plan element of the curve vector.</summary>
        public static LinearElement CreateFromCurveVector(CurveVector curveVector)
        {
            return CreateFromCurveVector(curveVector, false);
        }

        /// <summary>The pairs (distance along this, distance along the other) where the two elements' vertices match.</summary>
        public unsafe IList<DoubleValuePair> GetDistanceAlongMatches(LinearElement other)
        {
            return Pairs(other, false);
        }

        /// <summary>The pairs (position on this, position on the other) where the two elements' vertices match.</summary>
        public unsafe IList<DoubleValuePair> GetPositionMatches(LinearElement other)
        {
            return Pairs(other, true);
        }

        private unsafe IList<DoubleValuePair> Pairs(LinearElement other, bool byPosition)
        {
            var pairs = new List<DoubleValuePair>();
            if (other == null)
                return pairs;
            int count = NativeLinearElement.GetMatchCount(getBcLinearEl(), other.getBcLinearEl(), byPosition);
            if (count > 0)
            {
                double[] values1 = new double[count];
                double[] values2 = new double[count];
                fixed (double* values1P = values1)
                fixed (double* values2P = values2)
                    count = NativeLinearElement.GetMatches(getBcLinearEl(), other.getBcLinearEl(), byPosition, values1P, values2P, count);
                for (int i = 0; i < count; i++)
                    pairs.Add(new DoubleValuePair(values1[i], values2[i]));
            }
            GC.KeepAlive(this);
            GC.KeepAlive(other);
            return pairs;
        }

        /// <summary>The points at the connections of the kinds given.</summary>
        public unsafe LinearPointCollection StrokeByConnectionPoints(ConnectionPointTypes types)
        {
            return Points(NativeLinearElement.StrokeByConnectionPoints(getBcLinearEl(), (int)types));
        }

        /// <summary>Writes the element's kind, length and ends.</summary>
        public void Dump(TextWriter writer)
        {
            writer.WriteLine("{0}: length {1}, start ({2}), end ({3})", GetType().Name, Length,
                StartPoint.Coordinates, EndPoint.Coordinates);
        }
    }

    public partial class LinearPointCollection
    {
        /// <summary>The projection of these points on the other collection segment by segment (a pair of collections per segment).</summary>
        public unsafe LinearPointProjectionBySegmentsResult ProjectBySegments(LinearPointCollection other, double tolerance)
        {
            int count = NativeLinearElement.ProjectPointArraysBySegments(m_linearPointsP, other.GetNativePointArray(), tolerance, null, null, null, 0);
            var onThis = new IntPtr[Math.Max(count, 0)];
            var onOther = new IntPtr[onThis.Length];
            var reversed = new bool[onThis.Length];
            if (onThis.Length > 0)
            {
                fixed (IntPtr* onThisP = onThis)
                fixed (IntPtr* onOtherP = onOther)
                fixed (bool* reversedP = reversed)
                    count = NativeLinearElement.ProjectPointArraysBySegments(m_linearPointsP, other.GetNativePointArray(), tolerance,
                        (IBcLinearElPointArray**)onThisP, (IBcLinearElPointArray**)onOtherP, reversedP, onThis.Length);
            }
            GC.KeepAlive(this);
            GC.KeepAlive(other);
            if (count <= 0)
                return null;
            var segmentsOnThis = new LinearPointCollection[count];
            var segmentsOnOther = new LinearPointCollection[count];
            for (int i = 0; i < count; i++)
            {
                segmentsOnThis[i] = new LinearPointCollection((IBcLinearElPointArray*)onThis[i], m_Element);
                segmentsOnOther[i] = new LinearPointCollection((IBcLinearElPointArray*)onOther[i], other.m_Element);
            }
            Array.Resize(ref reversed, count);
            return new LinearPointProjectionBySegmentsResult(segmentsOnThis, segmentsOnOther, reversed);
        }
    }

    public partial class LinearPointProjectionBySegmentsResult
    {
        internal LinearPointProjectionBySegmentsResult(LinearPointCollection[] pointsOnThis, LinearPointCollection[] pointsOnProjected, bool[] isReverse)
        {
            m_segPointsOnProjSArray = pointsOnThis;
            m_segPointsOnPerpArray = pointsOnProjected;
            m_isReverseArrayAP = isReverse;
            m_numElPntArrays = pointsOnThis.Length;
        }
    }

    public unsafe abstract partial class ProfiledElement
    {
        /// <summary>Adds the element's high and low points (and end points when asked) to the points; gives the points back.</summary>
        public LinearPointCollection GetHighLowPoints(ProfileHighLowPointMode mode, bool endPoints, LinearPointCollection points)
        {
            LinearPointCollection highLow = GetHighLowPoints(mode, endPoints, Base.__TOL__);
            if (highLow != null)
                NativeLinearGeometry.Merge(points.GetNativePointArray(), highLow.GetNativePointArray());
            GC.KeepAlive(points);
            GC.KeepAlive(highLow);
            return points;
        }
    }

    public unsafe partial class ClosedLineString
    {
        /// <summary>A closed line string through the points (closed back to the first).</summary>
        public ClosedLineString(DPoint3d[] points)
            : this(NativeLinearElement.ClosedLineString(points))
        {
        }

        public static ClosedLineString CreateClosedLineString(DPoint3d[] points)
        {
            return new ClosedLineString(points);
        }
    }

    public unsafe partial class LineString3d
    {
        /// <summary>A 3D line string of one segment between the two points.</summary>
        public LineString3d(DPoint3d startPoint, DPoint3d endPoint)
            : this(new[] { startPoint, endPoint })
        {
        }
    }

    public unsafe partial class LinearComplex
    {
        /// <summary>The complex as a curve set of the given kind.</summary>
        public LinearElement ConvertToCurveSetComplex(CurveSetType type)
        {
            var converted = NativeLinearElement.ConvertToCurveSetComplex(getBcLinearEl(), (int)type);
            GC.KeepAlive(this);
            return CreateManagedGeometry(converted);
        }

        /// <summary>The kind of curve set the complex is.</summary>
        public CurveSetType CurveSetType
        {
            get
            {
                var type = (CurveSetType)NativeLinearElement.GetCurveSetType(getBcLinearEl());
                GC.KeepAlive(this);
                return type;
            }
        }

        /// <summary>The curve-set info of the component at the index (null for a component without one).</summary>
        public CurveSetInfo GetCurveSetInfoByIndex(int index)
        {
            IPrimitive primitive = GetSubLinearElements()[index] as IPrimitive;
            return primitive == null ? null : primitive.CurveSetInfo;
        }

        /// <summary>Gives the component at the index the curve-set info (its tag in the complex with it).</summary>
        public void SetCurveSetInfoByIndex(int index, CurveSetInfo info)
        {
            LinearElement component = GetSubLinearElements()[index];
            IPrimitive primitive = component as IPrimitive;
            if (primitive != null)
                primitive.CurveSetInfo = info;
            if (info != null && info.TagInComplex != null)
                component.TagInComplex = info.TagInComplex;
        }

        /// <summary>The component the parameter of the complex falls in.</summary>
        public LinearElement GetSubLinearElementAtParameter(double parameter)
        {
            var component = NativeLinearElement.GetSubElementAtParameter(getBcLinearEl(), parameter);
            GC.KeepAlive(this);
            return CreateManagedGeometry(component);
        }
    }

    internal static unsafe class NativeLinearElement
    {
        internal static IBcLinearClosedLineString* ClosedLineString(DPoint3d[] points)
        {
            if (points == null)
                throw new ArgumentNullException("points");
            fixed (DPoint3d* pointsP = points)
                return CreateClosedLineString(pointsP, points.Length, Base.__TOL__);
        }

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern IBcLinearClosedLineString* CreateClosedLineString(DPoint3d* points, int count, double tolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern IBcLinearElPointArray* ClonePointArray(IBcLinearElPointArray* points);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern bool ProjectPointArrays(IBcLinearElPointArray* points, IBcLinearElPointArray* otherPoints, int option, bool allowExtension, double tolerance,
            IBcLinearElPointArray** onThis, IBcLinearElPointArray** onOther, bool* reversed);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int ProjectPointArraysBySegments(IBcLinearElPointArray* points, IBcLinearElPointArray* otherPoints, double tolerance,
            IBcLinearElPointArray** onThis, IBcLinearElPointArray** onOther, bool* reversed, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int GetMatchCount(IBcLinearEl* element, IBcLinearEl* other, bool byPosition);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int GetMatches(IBcLinearEl* element, IBcLinearEl* other, bool byPosition, double* values1, double* values2, int maxCount);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern IBcLinearElPointArray* StrokeByConnectionPoints(IBcLinearEl* element, int types);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern IBcLinearEl* ConvertToCurveSetComplex(IBcLinearEl* complex, int type);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int GetCurveSetType(IBcLinearEl* complex);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern IBcLinearEl* GetSubElementAtParameter(IBcLinearEl* complex, double parameter);
    }
}
