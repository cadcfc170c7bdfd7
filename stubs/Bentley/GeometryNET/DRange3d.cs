// Stand-in for the host's geometry range (Bentley.GeometryNET.DRange3d): low and high corners.
namespace Bentley.GeometryNET
{
    public struct DRange3d
    {
        public DPoint3d Low;
        public DPoint3d High;

        /// <summary>The smallest range holding the points.</summary>
        public static DRange3d FromPoints(params DPoint3d[] points)
        {
            var range = new DRange3d();
            if (points.Length == 0)
                return range;
            range.Low = range.High = points[0];
            foreach (var point in points)
            {
                range.Low = new DPoint3d(System.Math.Min(range.Low.X, point.X), System.Math.Min(range.Low.Y, point.Y), System.Math.Min(range.Low.Z, point.Z));
                range.High = new DPoint3d(System.Math.Max(range.High.X, point.X), System.Math.Max(range.High.Y, point.Y), System.Math.Max(range.High.Z, point.Z));
            }
            return range;
        }

        public double XSize
        {
            get { return High.X - Low.X; }
        }

        public double YSize
        {
            get { return High.Y - Low.Y; }
        }
    }
}
