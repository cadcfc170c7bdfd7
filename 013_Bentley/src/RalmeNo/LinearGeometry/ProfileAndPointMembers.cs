// Members of LinearElement, ProfileElement and LinearPointCollection that the geometry model calls: the
// element's copy and user data, a profile's elevation at a station and its shifted or offset copies (native work
// reached through NativeProfileGeometry, declared without bodies), and the point collection's vertices, elevation
// along it (managed, from its points), point insertion and range by parameter (native).
using System;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    public abstract partial class LinearElement
    {
        /// <summary>A copy of the element.</summary>
        public LinearElement Clone()
        {
            return CloneInternal();
        }

        /// <summary>A number the caller keeps with the element (an index, a direction).</summary>
        public long UserData { get; set; }
    }

    public abstract unsafe partial class ProfileElement
    {
        /// <summary>The profile's elevation at the station.</summary>
        public double GetYAtX(double x)
        {
            double y = NativeProfileGeometry.GetYAtX(getBcLinearEl(), x);
            GC.KeepAlive(this);
            return y;
        }

        /// <summary>A copy of the profile moved along the stations.</summary>
        public ProfileElement GetShiftedProfileAlongX(double shiftX)
        {
            return Managed(NativeProfileGeometry.GetShiftedProfile(getBcLinearEl(), shiftX, 0.0)) as ProfileElement;
        }

        /// <summary>A copy of the profile moved up (or down) by the offset.</summary>
        public ProfileElement GetOffsetProfile(double offsetY)
        {
            return GetOffsetProfile(offsetY, 0.0);
        }

        /// <summary>A copy of the profile moved up by the offset and along the stations by the shift.</summary>
        public ProfileElement GetOffsetProfile(double offsetY, double shiftX)
        {
            return Managed(NativeProfileGeometry.GetShiftedProfile(getBcLinearEl(), shiftX, offsetY)) as ProfileElement;
        }
    }

    public partial class LinearPointCollection
    {
        /// <summary>The profile through the points: each at its distance along (x) and elevation (y).</summary>
        public ProfileLineString Profile
        {
            get
            {
                int count = Count;
                DPoint3d[] points = new DPoint3d[count];
                for (int i = 0; i < count; i++)
                {
                    LinearPoint point = Item(i);
                    points[i] = new DPoint3d(point.DistanceAlong, point.Coordinates.Z, 0.0);
                }
                return new ProfileLineString(points);
            }
        }

        /// <summary>The points' coordinates, in order.</summary>
        public DPoint3d[] GetVertices()
        {
            int count = Count;
            DPoint3d[] vertices = new DPoint3d[count];
            for (int i = 0; i < count; i++)
                vertices[i] = Item(i).Coordinates;
            return vertices;
        }

        /// <summary>
        /// The elevation at the distance along, interpolated between the points on either side (the end point's
        /// elevation past an end); NaN for an empty collection.
        /// </summary>
        public double GetZAtDistance(double distanceAlong)
        {
            int count = Count;
            if (count == 0)
                return double.NaN;
            LinearPoint previous = Item(0);
            if (distanceAlong <= previous.DistanceAlong)
                return previous.Coordinates.Z;
            for (int i = 1; i < count; i++)
            {
                LinearPoint next = Item(i);
                if (distanceAlong <= next.DistanceAlong)
                {
                    double length = next.DistanceAlong - previous.DistanceAlong;
                    if (length <= 0.0)
                        return next.Coordinates.Z;
                    double fraction = (distanceAlong - previous.DistanceAlong) / length;
                    return previous.Coordinates.Z + fraction * (next.Coordinates.Z - previous.Coordinates.Z);
                }
                previous = next;
            }
            return previous.Coordinates.Z;
        }

        /// <summary>Adds the point (measured on the collection's element, projected on it when asked) in its place along it.</summary>
        public unsafe void InsertPoint(DPoint3d point, bool projectOnElement)
        {
            IBcLinearEl* element = m_Element == null ? null : m_Element.GetNativeElement();
            NativeProfileGeometry.InsertPoint(m_linearPointsP, element, point, projectOnElement);
            GC.KeepAlive(this);
        }

        /// <summary>The elevation at the parameter, interpolated between the points on either side (as GetZAtDistance).</summary>
        public double GetZAtParameter(double parameter)
        {
            int count = Count;
            if (count == 0)
                return double.NaN;
            LinearPoint previous = Item(0);
            if (parameter <= previous.Parameter)
                return previous.Coordinates.Z;
            for (int i = 1; i < count; i++)
            {
                LinearPoint next = Item(i);
                if (parameter <= next.Parameter)
                {
                    double span = next.Parameter - previous.Parameter;
                    if (span <= 0.0)
                        return next.Coordinates.Z;
                    return previous.Coordinates.Z + (parameter - previous.Parameter) / span * (next.Coordinates.Z - previous.Coordinates.Z);
                }
                previous = next;
            }
            return previous.Coordinates.Z;
        }

        /// <summary>Keeps the points between the two distances along the element.</summary>
        public unsafe void SetRangeByDistances(double startDistance, double endDistance)
        {
            NativeProfileGeometry.SetRangeByDistances(m_linearPointsP, startDistance, endDistance);
            GC.KeepAlive(this);
        }

        /// <summary>Keeps the points between the two parameters of the element.</summary>
        public unsafe void SetRangeByParam(double startParameter, double endParameter)
        {
            NativeProfileGeometry.SetRangeByParam(m_linearPointsP, startParameter, endParameter);
            GC.KeepAlive(this);
        }
    }

    internal static class NativeProfileGeometry
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetYAtX(IBcLinearEl* profile, double x);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* GetShiftedProfile(IBcLinearEl* profile, double shiftX, double shiftY);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void InsertPoint(IBcLinearElPointArray* points, IBcLinearEl* element, DPoint3d point, bool projectOnElement);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void SetRangeByDistances(IBcLinearElPointArray* points, double startDistance, double endDistance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void SetRangeByParam(IBcLinearElPointArray* points, double startParameter, double endParameter);
    }
}

namespace Bentley.RalmeNo.LinearGeometry
{
    public unsafe partial class LineString3d
    {
        public int VerticesCount
        {
            get { return Vertices.Length; }
        }

        public DPoint3d Vertex(int index)
        {
            return Vertices[index];
        }

        /// <summary>The vertices in plan (elevation 0).</summary>
        public DPoint3d[] Vertices2d
        {
            get
            {
                DPoint3d[] vertices = Vertices;
                for (int i = 0; i < vertices.Length; i++)
                    vertices[i] = new DPoint3d(vertices[i].X, vertices[i].Y, 0.0);
                return vertices;
            }
        }
    }

    public partial class ProfileLineString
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

    public partial class LinearComplex
    {
        public int SubLinearElementsCount
        {
            get { return GetSubLinearElements().Length; }
        }

        public LinearElement GetSubLinearElementAtIndex(int index)
        {
            return GetSubLinearElements()[index];
        }
    }
}
