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
    /// The DTM's feature point replacement, clipping and difference, as the geometry model's terrain rules call them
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
            DPoint3d[] array = new List<DPoint3d>(points).ToArray();
            int status;
            fixed (DPoint3d* p = array)
            {
                status = (int)DTMEditingNative.replaceFeaturePoints(Handle, featureId.Id, p, array.Length);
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
            DPoint3d[] array = new List<DPoint3d>(points).ToArray();
            fixed (DPoint3d* p = array)
            {
                DTMException.CheckForErrorStatus((int)DTMEditingNative.clip(Handle, p, array.Length, (int)method));
            }
            Changed();
        }

        /// <summary> A copy of the DTM clipped by the polygon through the points; the DTM itself is left as it is. </summary>
        public unsafe DTM CloneAndClip(IEnumerable<DPoint3d> points, DTMClippingMethod method)
        {
            if (points == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("points"));
            DPoint3d[] array = new List<DPoint3d>(points).ToArray();
            BcDTM* clipped = null;
            fixed (DPoint3d* p = array)
            {
                DTMException.CheckForErrorStatus((int)DTMEditingNative.cloneAndClip(Handle, p, array.Length, (int)method, &clipped));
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
    }
}
