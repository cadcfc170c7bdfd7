namespace Bentley.TerrainModelNET
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.CompilerServices;
    using System.Security;
    using Bentley.Exceptions;
    using Bentley.GeometryNET;
    using Bentley.TerrainModel;

    /// <summary>
    /// The DTM's feature editing (point replacement, features of several segments, bulk deletion, user tags, point features),
    /// clipping, difference, raised copies, grade lines and path traces, as the geometry model's terrain rules call them
    /// (the terrain work is native).
    /// </summary>
    public partial class DTM
    {
        /// <summary> Replaces the points of the feature; throws when the DTM refuses. </summary>
        public unsafe void ReplaceFeaturePoints(DTMFeatureId featureId, DPoint3d[] points)
        {
            DTMException.CheckForErrorStatus(ReplaceFeaturePointsStatus(featureId, points));
        }

        /// <summary> Replaces the points of the feature; false when the DTM refuses (no such feature, too few points). </summary>
        public bool TryReplaceFeaturePoints(DTMFeatureId featureId, IEnumerable<DPoint3d> points)
        {
            return ReplaceFeaturePointsStatus(featureId, points) == 0;
        }

        private unsafe int ReplaceFeaturePointsStatus(DTMFeatureId featureId, IEnumerable<DPoint3d> points)
        {
            if (points == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("points"));
            DPoint3d[] pointArray = new List<DPoint3d>(points).ToArray();
            int status;
            fixed (DPoint3d* p = pointArray)
            {
                status = (int)DTMEditingNative.replaceFeaturePoints(Handle, featureId.Id, p, pointArray.Length);
            }
            if (status == 0)
                Changed();
            GC.KeepAlive(this);
            return status;
        }

        /// <summary> Clips the DTM by the polygon through the points, keeping what the method names. </summary>
        public unsafe void Clip(IEnumerable<DPoint3d> points, DTMClippingMethod method)
        {
            if (points == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("points"));
            DPoint3d[] pointArray = new List<DPoint3d>(points).ToArray();
            fixed (DPoint3d* p = pointArray)
            {
                DTMException.CheckForErrorStatus((int)DTMEditingNative.clip(Handle, p, pointArray.Length, (int)method));
            }
            Changed();
        }

        /// <summary> A copy of the DTM clipped by the polygon through the points; the DTM itself is left as it is. </summary>
        public unsafe DTM CloneAndClip(IEnumerable<DPoint3d> points, DTMClippingMethod method)
        {
            if (points == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("points"));
            DPoint3d[] pointArray = new List<DPoint3d>(points).ToArray();
            BcDTM* clipped = null;
            fixed (DPoint3d* p = pointArray)
            {
                DTMException.CheckForErrorStatus((int)DTMEditingNative.cloneAndClip(Handle, p, pointArray.Length, (int)method, &clipped));
            }
            GC.KeepAlive(this);
            return new DTM(clipped);
        }

        /// <summary> The DTM of the elevation differences between this DTM and the other where both have triangles. </summary>
        public unsafe DTM Delta(DTM other)
        {
            if (other == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("other"));
            BcDTM* delta = null;
            DTMException.CheckForErrorStatus((int)DTMEditingNative.delta(Handle, other.Handle, &delta));
            GC.KeepAlive(this);
            GC.KeepAlive(other);
            return new DTM(delta);
        }

        /// <summary> A copy of the DTM with every point raised by the (signed) value; the DTM itself is left as it is. </summary>
        public DTM DeltaElevation(double deltaElevation)
        {
            DTM copy = Clone();
            copy.OffsetDeltaElevation(deltaElevation);
            return copy;
        }

        /// <summary> The steepest-descent line from the point down the triangulated surface. </summary>
        public unsafe DPoint3d[] GradeLine(DPoint3d startPoint)
        {
            CheckIsTriangulated();
            DPoint3d[] line = null;
            DTMException.CheckForErrorStatus((int)DTMEditingNative.gradeLine(Handle, startPoint, points => { line = points; return true; }));
            GC.KeepAlive(this);
            return line ?? new DPoint3d[0];
        }

        /// <summary> Traces a path of the given slope and length from the point, handing its features to the delegate. </summary>
        public unsafe void TracePath(DPoint3d startPoint, double slope, double length, PathTracingCriteria criteria, DynamicFeaturesBrowsingDelegate hdlP, object oArg = null)
        {
            if (hdlP == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("hdlP"));
            CheckIsTriangulated();
            DTMException.CheckForErrorStatus((int)DTMEditingNative.tracePath(Handle, startPoint, slope, length, criteria, hdlP, oArg));
            GC.KeepAlive(this);
        }

        /// <summary> Traces the path of maximum ascent from a point, with no user argument for the delegate. </summary>
        public void TraceMaximumAscent(double minDepth, DPoint3d startPoint, DynamicFeaturesBrowsingDelegate hdlP)
        {
            TraceMaximumAscent(minDepth, startPoint, hdlP, null);
        }

        /// <summary> Traces the path of maximum descent from a point, with no user argument for the delegate. </summary>
        public void TraceMaximumDescent(double minDepth, DPoint3d startPoint, DynamicFeaturesBrowsingDelegate hdlP)
        {
            TraceMaximumDescent(minDepth, startPoint, hdlP, null);
        }

        /// <summary> Adds one feature of the type made of several segments; returns its identifier. </summary>
        public unsafe DTMFeatureId AddFeatureWithMultipleSegments(IEnumerable<DPoint3d[]> segments, DTMFeatureType featureType, long userTag)
        {
            DPoint3d[] points;
            int[] sizes;
            FlattenSegments(segments, out points, out sizes);
            long id;
            fixed (DPoint3d* p = points)
            fixed (int* n = sizes)
            {
                DTMException.CheckForErrorStatus((int)DTMEditingNative.addFeatureWithMultipleSegments(Handle, (int)featureType, p, n, sizes.Length, userTag, &id));
            }
            Changed();
            return new DTMFeatureId(id);
        }

        /// <summary> Replaces the feature by the segments; false when the DTM refuses (no such feature). </summary>
        public unsafe bool TryReplaceFeatureWithMultipleSegments(IEnumerable<DPoint3d[]> segments, DTMFeatureId featureId)
        {
            DPoint3d[] points;
            int[] sizes;
            FlattenSegments(segments, out points, out sizes);
            int status;
            fixed (DPoint3d* p = points)
            fixed (int* n = sizes)
            {
                status = (int)DTMEditingNative.replaceFeatureWithMultipleSegments(Handle, featureId.Id, p, n, sizes.Length);
            }
            if (status == 0)
                Changed();
            GC.KeepAlive(this);
            return status == 0;
        }

        private static void FlattenSegments(IEnumerable<DPoint3d[]> segments, out DPoint3d[] points, out int[] sizes)
        {
            if (segments == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("segments"));
            List<DPoint3d> all = new List<DPoint3d>();
            List<int> counts = new List<int>();
            foreach (DPoint3d[] segment in segments)
            {
                all.AddRange(segment);
                counts.Add(segment.Length);
            }
            points = all.ToArray();
            sizes = counts.ToArray();
        }

        /// <summary> Deletes each of the features. </summary>
        public void BulkDeleteFeaturesByFeatureId(IEnumerable<DTMFeatureId> featureIds)
        {
            if (featureIds == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("featureIds"));
            foreach (DTMFeatureId featureId in featureIds)
                DeleteFeatureById(featureId);
        }

        /// <summary> Gives every feature of the DTM the user tag. </summary>
        public unsafe void SetUserTagForAllFeatures(long userTag)
        {
            DTMException.CheckForErrorStatus((int)DTMEditingNative.setUserTagForAllFeatures(Handle, userTag));
            Changed();
        }

        /// <summary> Turns the DTM's loose points into point features of the user tag, at most the given number of points each. </summary>
        public unsafe void ConvertPointsToPointFeatures(long userTag, int maxPointsPerFeature)
        {
            DTMException.CheckForErrorStatus((int)DTMEditingNative.convertPointsToPointFeatures(Handle, userTag, maxPointsPerFeature));
            Changed();
        }
    }

    /// <summary>
    /// The criteria of a path trace (the native tracer's defaults).
    /// </summary>
    public class PathTracingCriteria
    {
    }

    internal static class DTMEditingNative
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt replaceFeaturePoints(BcDTM* dtm, long featureId, DPoint3d* points, int numPoints);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt clip(BcDTM* dtm, DPoint3d* points, int numPoints, int clippingMethod);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt cloneAndClip(BcDTM* dtm, DPoint3d* points, int numPoints, int clippingMethod, BcDTM** clipped);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt delta(BcDTM* dtm, BcDTM* other, BcDTM** delta);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt gradeLine(BcDTM* dtm, DPoint3d startPoint, Func<DPoint3d[], bool> browser);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt tracePath(BcDTM* dtm, DPoint3d startPoint, double slope, double length, PathTracingCriteria criteria, DynamicFeaturesBrowsingDelegate hdlP, object oArg);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt addFeatureWithMultipleSegments(BcDTM* dtm, int featureType, DPoint3d* points, int* segmentSizes, int numSegments, long userTag, long* featureId);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt replaceFeatureWithMultipleSegments(BcDTM* dtm, long featureId, DPoint3d* points, int* segmentSizes, int numSegments);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt setUserTagForAllFeatures(BcDTM* dtm, long userTag);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt convertPointsToPointFeatures(BcDTM* dtm, long userTag, int maxPointsPerFeature);
    }
}
