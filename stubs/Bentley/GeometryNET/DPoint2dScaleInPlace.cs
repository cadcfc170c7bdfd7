// Stand-in for the host geometry library's DPoint2d.ScaleInPlace (099_BraviLia scales a font size to UORs): both
// coordinates multiplied by the factor.
namespace Bentley.GeometryNET
{
    public static class DPoint2dScaleInPlace
    {
        extension(ref DPoint2d point)
        {
            public void ScaleInPlace(double scale)
            {
                point.X *= scale;
                point.Y *= scale;
            }
        }
    }
}
