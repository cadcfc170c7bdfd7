// Stand-in for the host geometry library's segment length (Bentley.GeometryNET.DSegment3d.Length): the distance from start
// to end point; an extension property so the segment struct itself is untouched.
using System;

namespace Bentley.GeometryNET
{
    public static class DSegment3dLength
    {
        extension(DSegment3d segment)
        {
            public double Length
            {
                get
                {
                    double dx = segment.EndPoint.X - segment.StartPoint.X;
                    double dy = segment.EndPoint.Y - segment.StartPoint.Y;
                    double dz = segment.EndPoint.Z - segment.StartPoint.Z;
                    return Math.Sqrt(dx * dx + dy * dy + dz * dz);
                }
            }
        }
    }
}
