// Stand-in for the host's plane vector (Bentley.GeometryNET.DVector2d).
namespace Bentley.GeometryNET
{
    public partial struct DVector2d
    {
        public double X;
        public double Y;

        public DVector2d(double x, double y)
        {
            X = x;
            Y = y;
        }

        public static explicit operator DPoint3d(DVector2d vector)
        {
            return new DPoint3d(vector.X, vector.Y, 0);
        }
    }
}
