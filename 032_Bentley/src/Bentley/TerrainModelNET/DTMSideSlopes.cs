namespace Bentley.TerrainModelNET
{
    using System;
    using System.Collections.Generic;
    using Bentley.Exceptions;
    using Bentley.GeometryNET;
    using Bentley.TerrainModel;

    /// <summary> The side of a boundary the side slopes are cast to. </summary>
    public enum DTMSideSlopeDirection
    {
        Left = 1,
        Right = 2,
        DirectionOfStrokeAndBoundingElements = 3,
    }

    /// <summary> How the slopes meet at the boundary's corners. </summary>
    public enum DTMSideSlopeCornerOption
    {
        AnyCorner = 1,
        Gap = 2,
    }

    /// <summary> How corners are filled: by inserted radials or by stroking. </summary>
    public enum DTMSideSlopeStrokeCornerOption
    {
        Insertion = 1,
        Stroking = 2,
        NearestStrokeWithPoints = 3,
    }

    /// <summary> Which slope (cut or fill) a radial takes. </summary>
    public enum DTMSideSlopeCutFillOption
    {
        AllBasedOnSlope = 1,
        CutOnly = 2,
        FillOnly = 3,
    }

    /// <summary> The direction a radial is cast in. </summary>
    public enum DTMSideSlopeRadialOption
    {
        RadialOutward = 1,
        RadialInward = 2,
    }

    /// <summary> What a side slope is cast to. </summary>
    public enum DTMSideSlopeOption
    {
        RadialToSurface = 1,
        HorizontalToElevation = 2,
        HorizontalDistance = 3,
        VerticalDistantFromDesign = 4,
        RadialToSurfaceWithElevationLimit = 5,
        RadialToSurfaceWithHorizontalLimit = 6,
        RadialToSurfaceWithVerticalDistanceLimit = 7,
        ToHorizontalDistance = 8,
        ElevationOrDistance = 9,
        BothStrokeDirection = 10,
        RightStrokeDirection = 11,
    }

    /// <summary> Which part of a terrain a clip keeps. </summary>
    public enum DTMClippingMethod
    {
        Internal = 1,
        External = 2,
        Inside = 3,
        Include = 4,
        Sparse = 5,
        InternalToTheBoundary = 6,
    }

    /// <summary>
    /// A side-slope table: the boundary points with what each radial is cast to, the boundary's
    /// direction and corner options, and the feature codes of the slopes' start and end. CalculateSideSlopes
    /// builds the slope terrains.
    /// </summary>
    public class DTMSideSlopeInput
    {
        private readonly List<Radial> m_radials = new List<Radial>();

        private struct Radial
        {
            public DPoint3d Point;
            public DTMSideSlopeOption Kind;
            public DTMSideSlopeRadialOption RadialOption;
            public DTMSideSlopeCutFillOption CutFillOption;
            public DTM Surface;
            public double CutSlope;
            public double FillSlope;
            public double Value;
        }

        public DTMSideSlopeInput(DTMSideSlopeDirection direction, DTMSideSlopeCornerOption cornerOption, DTMSideSlopeStrokeCornerOption strokeCornerOption,
            double cornerStroke, double pointTolerance, long startCode, long endCode)
        {
            Direction = direction;
            CornerOption = cornerOption;
            StrokeCornerOption = strokeCornerOption;
            CornerStroke = cornerStroke;
            PointTolerance = pointTolerance;
            StartCode = startCode;
            EndCode = endCode;
        }

        public DTMSideSlopeDirection Direction { get; }
        public DTMSideSlopeCornerOption CornerOption { get; }
        public DTMSideSlopeStrokeCornerOption StrokeCornerOption { get; }
        public double CornerStroke { get; }
        public double PointTolerance { get; }
        public long StartCode { get; }
        public long EndCode { get; }

        /// <summary> The number of radials in the table. </summary>
        public int Count
        {
            get { return m_radials.Count; }
        }

        private void Add(DTMSideSlopeOption kind, DPoint3d point, DTMSideSlopeRadialOption radialOption, DTMSideSlopeCutFillOption cutFillOption,
            DTM surface, double cutSlope, double fillSlope, double value)
        {
            m_radials.Add(new Radial
            {
                Point = point, Kind = kind, RadialOption = radialOption, CutFillOption = cutFillOption,
                Surface = surface, CutSlope = cutSlope, FillSlope = fillSlope, Value = value,
            });
        }

        public void AddRadialToSurface(DPoint3d point, DTMSideSlopeRadialOption radialOption, DTMSideSlopeCutFillOption cutFillOption, DTM surface, double cutSlope, double fillSlope)
        {
            Add(DTMSideSlopeOption.RadialToSurface, point, radialOption, cutFillOption, surface, cutSlope, fillSlope, 0);
        }

        public void AddRadialToElevation(DPoint3d point, DTMSideSlopeRadialOption radialOption, DTMSideSlopeCutFillOption cutFillOption, DTM surface, double cutSlope, double fillSlope, double elevation)
        {
            Add(DTMSideSlopeOption.HorizontalToElevation, point, radialOption, cutFillOption, surface, cutSlope, fillSlope, elevation);
        }

        public void AddRadialOutHorizontalDistance(DPoint3d point, DTMSideSlopeRadialOption radialOption, DTMSideSlopeCutFillOption cutFillOption, DTM surface, double slope, double distance)
        {
            Add(DTMSideSlopeOption.HorizontalDistance, point, radialOption, cutFillOption, surface, slope, slope, distance);
        }

        public void AddRadialToDeltaElevation(DPoint3d point, DTMSideSlopeRadialOption radialOption, DTMSideSlopeCutFillOption cutFillOption, DTM surface, double cutSlope, double fillSlope, double deltaElevation)
        {
            Add(DTMSideSlopeOption.VerticalDistantFromDesign, point, radialOption, cutFillOption, surface, cutSlope, fillSlope, deltaElevation);
        }

        public void AddRadialToSurfaceWithElevationLimit(DPoint3d point, DTMSideSlopeRadialOption radialOption, DTMSideSlopeCutFillOption cutFillOption, DTM surface, double cutSlope, double fillSlope, double elevation)
        {
            Add(DTMSideSlopeOption.RadialToSurfaceWithElevationLimit, point, radialOption, cutFillOption, surface, cutSlope, fillSlope, elevation);
        }

        public void AddRadialToSurfaceWithHorizontalLimit(DPoint3d point, DTMSideSlopeRadialOption radialOption, DTMSideSlopeCutFillOption cutFillOption, DTM surface, double cutSlope, double fillSlope, double horizontalLimit)
        {
            Add(DTMSideSlopeOption.RadialToSurfaceWithHorizontalLimit, point, radialOption, cutFillOption, surface, cutSlope, fillSlope, horizontalLimit);
        }

        public void AddRadialToSurfaceWithVerticalDistanceLimit(DPoint3d point, DTMSideSlopeRadialOption radialOption, DTMSideSlopeCutFillOption cutFillOption, DTM surface, double cutSlope, double fillSlope, double verticalLimit)
        {
            Add(DTMSideSlopeOption.RadialToSurfaceWithVerticalDistanceLimit, point, radialOption, cutFillOption, surface, cutSlope, fillSlope, verticalLimit);
        }

        /// <summary>
        /// Casts every radial of the table and builds the slope terrains (one a continuous run of the
        /// boundary).
        /// </summary>
        public unsafe DTM[] CalculateSideSlopes()
        {
            if (m_radials.Count == 0)
                throw ThrowingPolicy.Apply(new InvalidOperationException("The side-slope table has no radials."));
            IntPtr table = Module1.createSideSlopeTable((int)Direction, (int)CornerOption, (int)StrokeCornerOption, CornerStroke, PointTolerance, StartCode, EndCode);
            try
            {
                foreach (Radial radial in m_radials)
                {
                    BcDTM* surface = radial.Surface == null ? null : radial.Surface.Handle;
                    DTMException.CheckForErrorStatus((int)Module1.addSideSlopeRadial(table, (int)radial.Kind, radial.Point, (int)radial.RadialOption,
                        (int)radial.CutFillOption, surface, radial.CutSlope, radial.FillSlope, radial.Value));
                    GC.KeepAlive(radial.Surface);
                }
                var results = new List<DTM>();
                DTMException.CheckForErrorStatus((int)Module1.calculateSideSlopes(table, (dtm, arg) => { results.Add(DTM.FromHandle(dtm)); return true; }, null));
                return results.ToArray();
            }
            finally
            {
                Module1.deleteSideSlopeTable(table);
            }
        }
    }

    /// <summary>
    /// What a pond is designed to: its boundary, side slope, free board, design method and target (a volume
    /// or an elevation). CreatePond builds its terrain.
    /// </summary>
    public class DTMPondDesignCriteria
    {
        /// <summary> How the pond is grown from its boundary. </summary>
        public enum DTMPondDesignMethodEnum
        {
            Top = 1,
            Perimeter = 2,
            Downward = 3,
            OffsetInvert = 4,
        }

        /// <summary> What the pond is sized to. </summary>
        public enum DTMPondTargetEnum
        {
            VolumeTarget = 1,
            TargetElevation = 2,
            Elevation = 3,
        }

        /// <summary> The outcome of a pond design. </summary>
        public enum DTMPondResult
        {
            Success = 0,
            TargetVolumeExceedsPondMaxVolume = 1,
            TargetVolumeLessThanPondBoundary = 2,
            UnknownError = 3,
        }

        private DPoint3d[] m_referencePoints = new DPoint3d[0];

        public double SideSlope { get; set; }
        public double FreeBoard { get; set; }
        public DTMPondDesignMethodEnum PondDesignMethod { get; set; }
        public DTMPondTargetEnum PondTarget { get; set; }
        public double TargetElevation { get; set; }
        public double TargetVolume { get; set; }

        /// <summary> The pond's boundary points. </summary>
        public void SetReferencePoints(DPoint3d[] points)
        {
            m_referencePoints = points == null ? new DPoint3d[0] : (DPoint3d[])points.Clone();
        }

        /// <summary> Designs the pond; its terrain comes back when the design succeeds, else null. </summary>
        public unsafe DTMPondResult CreatePond(out DTM dtm)
        {
            dtm = null;
            if (m_referencePoints.Length < 3)
                return DTMPondResult.UnknownError;
            BcDTM* native = null;
            int result;
            fixed (DPoint3d* points = m_referencePoints)
            {
                result = Module1.createPond(points, m_referencePoints.Length, SideSlope, FreeBoard, (int)PondDesignMethod, (int)PondTarget,
                    TargetElevation, TargetVolume, &native);
            }
            if (null != native)
                dtm = DTM.FromHandle(new IntPtr(native));
            return Enum.IsDefined(typeof(DTMPondResult), result) ? (DTMPondResult)result : DTMPondResult.UnknownError;
        }
    }
}
