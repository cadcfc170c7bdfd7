namespace Bentley.TerrainModelNET
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Security;
    using Bentley.Exceptions;
    using Bentley.TerrainModel;

    /// <summary> How finely a TIN filter thins the points. </summary>
    public enum FilterOption
    {
        Fine = 0,
        Medium = 1,
        Coarse = 2,
    }

    /// <summary> Criteria of a TIN filter: the elevation tolerance, the granularity, whether removed points are reinserted. </summary>
    public class TinFilterCriteria
    {
        public double ZTolerance { get; set; }

        public FilterOption Option { get; set; }

        public bool ReinsertOption { get; set; }
    }

    /// <summary> Criteria of a tile filter: the elevation tolerance, the start tile length, the points a tile keeps and how often a tile divides. </summary>
    public class TileFilterCriteria
    {
        public double ZTolerance { get; set; }

        public double TileLength { get; set; }

        public int MaxTilePoints { get; set; }

        public int MaxTileDivide { get; set; }
    }

    /// <summary> What a point filter did: the points before and after, and the reduction in percent. </summary>
    public class FilterResult
    {
        public int NumberOfPointsBeforeFiltering { get; internal set; }

        public int NumberOfPointsAfterFiltering { get; internal set; }

        public double FilterReduction { get; internal set; }
    }

    public partial class DTM
    {
        /// <summary> Thins the DTM's random points by a TIN filter. </summary>
        public unsafe FilterResult TinFilterPoints(TinFilterCriteria criteria)
        {
            if (criteria == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("criteria"));
            int before, after;
            DTMException.CheckForErrorStatus((int)DTMFilterNative.tinFilterPoints(Handle, (int)criteria.Option, criteria.ZTolerance, criteria.ReinsertOption, &before, &after));
            CheckMemoryPressure();
            GC.KeepAlive(this);
            return Result(before, after);
        }

        /// <summary> Thins the DTM's random points by tiles. </summary>
        public unsafe FilterResult TileFilterPoints(TileFilterCriteria criteria)
        {
            if (criteria == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("criteria"));
            int before, after;
            DTMException.CheckForErrorStatus((int)DTMFilterNative.tileFilterPoints(Handle, criteria.MaxTilePoints, criteria.MaxTileDivide, criteria.TileLength, criteria.ZTolerance, &before, &after));
            CheckMemoryPressure();
            GC.KeepAlive(this);
            return Result(before, after);
        }

        private static FilterResult Result(int before, int after)
        {
            return new FilterResult
            {
                NumberOfPointsBeforeFiltering = before,
                NumberOfPointsAfterFiltering = after,
                FilterReduction = before == 0 ? 0.0 : 100.0 * (before - after) / before,
            };
        }
    }

    /// <summary> The terrain engine's point filters (native, not in the tree: declared without bodies). </summary>
    internal static class DTMFilterNative
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt tinFilterPoints(BcDTM* dtm, int filterOption, double zTolerance, bool reinsert, int* numPointsBefore, int* numPointsAfter);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DTMStatusInt tileFilterPoints(BcDTM* dtm, int maxTilePoints, int maxTileDivide, double tileLength, double zTolerance, int* numPointsBefore, int* numPointsAfter);
    }
}
