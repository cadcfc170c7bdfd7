namespace Bentley.TerrainModelNET
{
    using Bentley.GeometryNET;

    /// <summary>
    /// A point draped on a DTM: its coordinates on the surface and where it fell.
    /// </summary>
    public class DTMDrapedPoint
    {
        public DTMDrapedPoint(DPoint3d coordinates, DTMDrapedPointCode code)
        {
            Coordinates = coordinates;
            Code = code;
        }

        public DPoint3d Coordinates { get; }

        public DTMDrapedPointCode Code { get; }
    }

    /// <summary>
    /// A point of a line draped on a DTM: its coordinates, its distance along the line and where it fell.
    /// </summary>
    public class DTMDrapedLinearElementPoint
    {
        public DTMDrapedLinearElementPoint(DPoint3d coordinates, double distanceAlong, DTMDrapedLinearElementPointCode code)
        {
            Coordinates = coordinates;
            DistanceAlong = distanceAlong;
            Code = code;
        }

        public DPoint3d Coordinates { get; }

        public double DistanceAlong { get; }

        public DTMDrapedLinearElementPointCode Code { get; }
    }
}
