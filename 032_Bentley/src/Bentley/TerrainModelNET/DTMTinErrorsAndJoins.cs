namespace Bentley.TerrainModelNET
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Security;
    using Bentley.Exceptions;
    using Bentley.TerrainModel;

    /// <summary>
    /// The features the triangulation found in error and the joining of features' ends, as the geometry model's terrain
    /// error factory and interpolation source call them (the terrain work is native).
    /// </summary>
    public partial class DTM
    {
        /// <summary> Browses the features the last triangulation reported in error (open voids, crossing features…). </summary>
        public unsafe void BrowseFeaturesWithTinErrors(LinearFeaturesBrowsingDelegate hdlP, object oArg)
        {
            if (hdlP == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("hdlP"));
            DTMException.CheckForErrorStatus((int)DTMTinErrorsNative.browseFeaturesWithTinErrors(Handle,
                info => hdlP(new DTMFeatureInfoDirect((Bentley.TerrainModel.DTMFeatureInfo*)info.ToPointer()), oArg)));
            GC.KeepAlive(this);
        }

        /// <summary> Joins the features of the type whose ends lie within the tolerance of each other. </summary>
        public unsafe void JoinFeatures(DTMFeatureType featureType, double tolerance)
        {
            DTMException.CheckForErrorStatus((int)DTMTinErrorsNative.joinFeatures(Handle, (global::DTMFeatureType)featureType, tolerance));
            Changed();
            GC.KeepAlive(this);
        }
    }

    internal static class DTMTinErrorsNative
    {
        // Hands each feature in error to the browser as a new native feature info (the managed wrapper deletes it).
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt browseFeaturesWithTinErrors(BcDTM* dtm, Func<IntPtr, bool> browser);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt joinFeatures(BcDTM* dtm, global::DTMFeatureType featureType, double tolerance);
    }
}
