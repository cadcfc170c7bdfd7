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

        /// <summary>The empty range (low above high), which any point extends.</summary>
        public static DRange3d NullRange
        {
            get
            {
                return new DRange3d { Low = new DPoint3d(double.MaxValue, double.MaxValue, double.MaxValue), High = new DPoint3d(-double.MaxValue, -double.MaxValue, -double.MaxValue) };
            }
        }

        public static DRange3d FromPoint(DPoint3d point)
        {
            return new DRange3d { Low = point, High = point };
        }

        public bool IsEmpty()
        {
            return Low.X > High.X || Low.Y > High.Y || Low.Z > High.Z;
        }

        public void Extend(DPoint3d point)
        {
            if (IsEmpty())
            {
                Low = High = point;
                return;
            }
            Low = new DPoint3d(System.Math.Min(Low.X, point.X), System.Math.Min(Low.Y, point.Y), System.Math.Min(Low.Z, point.Z));
            High = new DPoint3d(System.Math.Max(High.X, point.X), System.Math.Max(High.Y, point.Y), System.Math.Max(High.Z, point.Z));
        }

        public void ExtendX(double x)
        {
            Low.X = System.Math.Min(Low.X, x);
            High.X = System.Math.Max(High.X, x);
        }

        public void ExtendY(double y)
        {
            Low.Y = System.Math.Min(Low.Y, y);
            High.Y = System.Math.Max(High.Y, y);
        }

        public bool ContainsXY(DPoint3d point)
        {
            return point.X >= Low.X && point.X <= High.X && point.Y >= Low.Y && point.Y <= High.Y;
        }
    }
}
