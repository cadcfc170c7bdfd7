// Stand-in for the host's geometry range (Bentley.GeometryNET.DRange3d): low and high corners.
namespace Bentley.GeometryNET
{
    public struct DRange3d
    {
        public DPoint3d Low;
        public DPoint3d High;
    }
}
