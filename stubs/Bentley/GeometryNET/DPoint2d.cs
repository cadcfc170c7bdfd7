// Stand-in for the host geometry library's 2D point (Bentley.GeometryNET): a plain value.
namespace Bentley.GeometryNET
{
    public partial struct DPoint2d
    {
        public double X;
        public double Y;

        public DPoint2d(double x, double y)
        {
            X = x; Y = y;
        }
    }
}
