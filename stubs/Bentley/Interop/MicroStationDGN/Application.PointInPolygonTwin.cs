// Stand-in for the host's COM Application.Point3dInPolygonXY with the point and vertices passed by value (COM lets either
// form be passed; 216_Signals passes them so): the by-reference form's answer. Generic, as the other point twins.
namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        public int Point3dInPolygonXY<T>(T Point, T[] PolygonVertices, double Tolerance) where T : struct
        {
            Point3d point = (Point3d)(object)Point;
            Point3d[] vertices = System.Array.ConvertAll(PolygonVertices, v => (Point3d)(object)v);
            return Point3dInPolygonXY(ref point, ref vertices, Tolerance);
        }
    }
}
