namespace Bentley.TerrainModelNET
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.CompilerServices;
    using System.Security;
    using Bentley.Exceptions;
    using Bentley.GeometryNET;
    using Bentley.TerrainModel;

    public partial class DTM
    {
        private DateTime m_lastModifiedTime = DateTime.Now;

        /// <summary> When the DTM was made or last changed through this object (features added, file saved). </summary>
        public DateTime LastModifiedTime
        {
            get { return m_lastModifiedTime; }
        }

        /// <summary> Adds a linear feature of the type through the points (user tag 0 when none is given: no tag); returns its identifier. </summary>
        public unsafe DTMFeatureId AddLinearFeature(IEnumerable<DPoint3d> points, DTMFeatureType featureType, long userTag = 0)
        {
            if (points == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("points"));
            DPoint3d[] pointArray = new List<DPoint3d>(points).ToArray();
            long id;
            fixed (DPoint3d* p = pointArray)
            {
                DTMException.CheckForErrorStatus((int)DTMFeatureNative.addLinearFeature(Handle, (global::DTMFeatureType)featureType, p, pointArray.Length, userTag, &id));
            }
            Changed();
            return new DTMFeatureId(id);
        }

        /// <summary> Adds a point feature of the points; returns its identifier. </summary>
        public unsafe DTMFeatureId AddPointFeature(IEnumerable<DPoint3d> points, long userTag)
        {
            if (points == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("points"));
            DPoint3d[] pointArray = new List<DPoint3d>(points).ToArray();
            long id;
            fixed (DPoint3d* p = pointArray)
            {
                DTMException.CheckForErrorStatus((int)DTMFeatureNative.addPointFeature(Handle, p, pointArray.Length, userTag, &id));
            }
            Changed();
            return new DTMFeatureId(id);
        }

        /// <summary> Adds a point feature of one point (user tag 0 when none is given: no tag). </summary>
        public DTMFeatureId AddPointFeature(DPoint3d point, long userTag = 0)
        {
            return AddPointFeature(new[] { point }, userTag);
        }

        /// <summary> The triangulation parameters SetTriangulationParameters set. </summary>
        public unsafe void GetTriangulationParameters(out double pointTol, out double lineTol, out DTMEdgeOption edgeOption, out double maxSide)
        {
            double p, l, m;
            int edge;
            DTMException.CheckForErrorStatus((int)DTMFeatureNative.getTriangulationParameters(Handle, &p, &l, &edge, &m));
            GC.KeepAlive(this);
            pointTol = p;
            lineTol = l;
            edgeOption = (DTMEdgeOption)edge;
            maxSide = m;
        }

        /// <summary> The range of the DTM's points. </summary>
        public unsafe DRange3d Range3d
        {
            get
            {
                DPoint3d low, high;
                DTMException.CheckForErrorStatus((int)DTMFeatureNative.getRange(Handle, &low, &high));
                GC.KeepAlive(this);
                return DRange3d.FromPoints(low, high);
            }
        }

        /// <summary> The points of the triangulated DTM's outer boundary. </summary>
        public unsafe DPoint3d[] GetBoundary()
        {
            DPoint3d[] boundary = null;
            DTMException.CheckForErrorStatus((int)DTMFeatureNative.getBoundary(Handle, points => { boundary = points; return true; }));
            GC.KeepAlive(this);
            return boundary ?? new DPoint3d[0];
        }

        /// <summary> Writes the DTM to a file. </summary>
        public unsafe void Save(string fileName)
        {
            if (fileName == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("fileName"));
            DTMException.CheckForErrorStatus((int)DTMFeatureNative.saveToFile(Handle, fileName));
            GC.KeepAlive(this);
            m_lastModifiedTime = DateTime.Now;
        }

        /// <summary> Reads a DTM from a file. </summary>
        public static unsafe DTM CreateFromFile(string fileName)
        {
            if (fileName == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("fileName"));
            BcDTM* dtm = null;
            DTMException.CheckForErrorStatus((int)DTMFeatureNative.loadFromFile(fileName, &dtm));
            return new DTM(dtm);
        }

        private void Changed()
        {
            m_lastModifiedTime = DateTime.Now;
            CheckMemoryPressure();
            GC.KeepAlive(this);
        }
    }

    /// <summary> The terrain engine's feature, range, boundary and file functions (native, not in the tree: declared without bodies). </summary>
    internal static class DTMFeatureNative
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt addLinearFeature(BcDTM* dtm, global::DTMFeatureType featureType, DPoint3d* points, int numPoints, long userTag, long* featureId);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt addPointFeature(BcDTM* dtm, DPoint3d* points, int numPoints, long userTag, long* featureId);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt getTriangulationParameters(BcDTM* dtm, double* pointTol, double* lineTol, int* edgeOption, double* maxSide);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt getRange(BcDTM* dtm, DPoint3d* low, DPoint3d* high);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt getBoundary(BcDTM* dtm, Func<DPoint3d[], bool> browser);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt saveToFile(BcDTM* dtm, string fileName);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt loadFromFile(string fileName, BcDTM** dtm);
    }
}
