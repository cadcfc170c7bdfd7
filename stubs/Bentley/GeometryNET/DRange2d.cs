// Stand-in for the host's plane range (Bentley.GeometryNET.DRange2d): low and high corners.
namespace Bentley.GeometryNET
{
    public struct DRange2d
    {
        public DPoint2d Low;
        public DPoint2d High;
    }
}
