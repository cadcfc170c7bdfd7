namespace Bentley.TerrainModelNET
{
    using System;
    using System.Collections.Generic;
    using Bentley.Exceptions;
    using Bentley.GeometryNET;
    using Bentley.TerrainModel;

    /// <summary> Called for each linear feature found while browsing; returning false stops the browsing. </summary>
    public delegate bool LinearFeaturesBrowsingDelegate(DTMFeatureInfo featureInfo, object oArg);

    /// <summary> Called for each point feature found while browsing; returning false stops the browsing. </summary>
    public delegate bool PointFeaturesBrowsingDelegate(DTMFeatureInfo featureInfo, object oArg);

    /// <summary> Called with each batch of points found while browsing; returning false stops the browsing. </summary>
    public delegate bool PointsBrowsingDelegate(DPoint3d[] points, object oArg);

    /// <summary> Called with each batch of the DTM's points, which it may change in place; false stops. </summary>
    public delegate bool DTMTransformCallbackDelegate(DPoint3d[] points, object oArg);

    /// <summary> Criteria for browsing the linear features of a DTM. </summary>
    public class LinearFeaturesBrowsingCriteria : DTMBrowsingCriteria
    {
    }

    /// <summary> Criteria for browsing the point features of a DTM. </summary>
    public class PointFeaturesBrowsingCriteria : DTMBrowsingCriteria
    {
    }

    /// <summary> Which points a point browse visits. </summary>
    public enum PointSelection
    {
        AllPoints = 0,
        Random = 1,
        AllRandomPoints = 2,
    }

    /// <summary> Criteria for browsing the points of a DTM: which points, at most how many (0: all). </summary>
    public class PointsBrowsingCriteria : DTMBrowsingCriteria
    {
        public PointSelection SelectionOption { get; set; }

        public int MaxPoints { get; set; }
    }

    /// <summary> Where a volume is computed: inside the polygon, or everywhere when it is null. </summary>
    public class VolumeCriteria
    {
        public IEnumerable<DPoint3d> VolumePolygon { get; set; }
    }

    /// <summary> A prismoidal volume: the cut and fill between a DTM and a surface or elevation. </summary>
    public class VolumeResult
    {
        public double CutVolume { get; internal set; }

        public double FillVolume { get; internal set; }
    }

    /// <summary> The cut and fill between two DTMs. </summary>
    public class CutFillResult
    {
        public double CutVolume { get; internal set; }

        public double FillVolume { get; internal set; }
    }

    public partial class DTM
    {
        /// <summary> Browses the linear features of a type. </summary>
        public unsafe void BrowseLinearFeatures(LinearFeaturesBrowsingCriteria criteria, DTMFeatureType featureType, LinearFeaturesBrowsingDelegate hdlP, object oArg)
        {
            if (criteria == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("criteria"));
            if (hdlP == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("hdlP"));
            DTMException.CheckForErrorStatus((int)Module1.browseFeatures(Handle, (global::DTMFeatureType)featureType, criteria.MaxFeatures,
                info => hdlP(new DTMFeatureInfoDirect((Bentley.TerrainModel.DTMFeatureInfo*)info.ToPointer()), oArg)));
            GC.KeepAlive(this);
        }

        /// <summary> Browses the point features. </summary>
        public unsafe void BrowsePointFeatures(PointFeaturesBrowsingCriteria criteria, PointFeaturesBrowsingDelegate hdlP, object oArg)
        {
            if (criteria == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("criteria"));
            if (hdlP == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("hdlP"));
            DTMException.CheckForErrorStatus((int)Module1.browseFeatures(Handle, (global::DTMFeatureType)DTMFeatureType.Spot, criteria.MaxFeatures,
                info => hdlP(new DTMFeatureInfoDirect((Bentley.TerrainModel.DTMFeatureInfo*)info.ToPointer()), oArg)));
            GC.KeepAlive(this);
        }

        /// <summary> Browses the points the criteria select, in batches. </summary>
        public unsafe void BrowsePoints(PointsBrowsingCriteria criteria, PointsBrowsingDelegate hdlP, object oArg)
        {
            if (criteria == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("criteria"));
            if (hdlP == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("hdlP"));
            DTMException.CheckForErrorStatus((int)Module1.browsePoints(Handle, (int)criteria.SelectionOption, criteria.MaxPoints, points => hdlP(points, oArg)));
            GC.KeepAlive(this);
        }

        /// <summary> Hands the DTM's points to the callback to change in place. </summary>
        public unsafe void TransformPointsUsingCallback(DTMTransformCallbackDelegate hdlP, object oArg)
        {
            if (hdlP == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("hdlP"));
            DTMException.CheckForErrorStatus((int)Module1.transformPoints(Handle, points => hdlP(points, oArg)));
            GC.KeepAlive(this);
        }

        /// <summary> Deletes every feature of a type. </summary>
        public unsafe void DeleteFeaturesByType(DTMFeatureType featureType)
        {
            DTMException.CheckForErrorStatus((int)Module1.deleteFeaturesByType(Handle, (global::DTMFeatureType)featureType));
            CheckMemoryPressure();
            GC.KeepAlive(this);
        }

        private static DPoint3d[] Polygon(VolumeCriteria criteria)
        {
            return criteria == null || criteria.VolumePolygon == null ? new DPoint3d[0] : new List<DPoint3d>(criteria.VolumePolygon).ToArray();
        }

        /// <summary> The cut and fill between this DTM and another. </summary>
        public unsafe CutFillResult CalculateCutFillVolume(DTM other, VolumeCriteria criteria)
        {
            if (other == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("other"));
            double cut, fill;
            DPoint3d[] polygon = Polygon(criteria);
            fixed (DPoint3d* p = polygon)
            {
                DTMException.CheckForErrorStatus((int)Module1.calculateVolume(Handle, other.Handle, 0, p, polygon.Length, &cut, &fill));
            }
            GC.KeepAlive(this);
            GC.KeepAlive(other);
            return new CutFillResult { CutVolume = cut, FillVolume = fill };
        }

        /// <summary> The prismoidal cut and fill between this DTM and an elevation. </summary>
        public unsafe VolumeResult CalculatePrismoidalVolumeToElevation(double elevation, VolumeCriteria criteria)
        {
            double cut, fill;
            DPoint3d[] polygon = Polygon(criteria);
            fixed (DPoint3d* p = polygon)
            {
                DTMException.CheckForErrorStatus((int)Module1.calculateVolume(Handle, null, elevation, p, polygon.Length, &cut, &fill));
            }
            GC.KeepAlive(this);
            return new VolumeResult { CutVolume = cut, FillVolume = fill };
        }

        /// <summary> The prismoidal cut and fill between this DTM and another. </summary>
        public unsafe VolumeResult CalculatePrismoidalVolumeToSurface(DTM other, VolumeCriteria criteria)
        {
            CutFillResult result = CalculateCutFillVolume(other, criteria);
            return new VolumeResult { CutVolume = result.CutVolume, FillVolume = result.FillVolume };
        }
    }

    public abstract partial class DTMFeatureInfo
    {
        /// <summary> The feature's points. </summary>
        public abstract DPoint3d[] Points { get; }
    }

    internal unsafe partial class DTMFeatureInfoDirect
    {
        public override DPoint3d[] Points
        {
            get
            {
                int count = Module1.getDtmFeaturePointCount(m_impl);
                DPoint3d[] points = new DPoint3d[count];
                fixed (DPoint3d* p = points)
                {
                    Module1.getDtmFeaturePoints(m_impl, p, count);
                }
                GC.KeepAlive(this);
                return points;
            }
        }
    }
}
