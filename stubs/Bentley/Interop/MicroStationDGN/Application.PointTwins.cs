// Stand-in for the host's COM application (Bentley.Interop.MicroStationDGN.Application): the by-reference and by-value
// twins of point members that 202's add-in calls the other way (COM lets either be passed); generic, so that each
// call finds one form and Visual Basic callers keep theirs.
namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        public bool Point3dEqualTolerance<T>(ref T Point1, ref T Point2, double Tolerance) where T : struct
        {
            return Point3dEqualTolerance((Point3d)(object)Point1, (Point3d)(object)Point2, Tolerance);
        }

        public double Point3dDistance<T>(T Point1, T Point2) where T : struct
        {
            Point3d p1 = (Point3d)(object)Point1, p2 = (Point3d)(object)Point2;
            return Point3dDistance(ref p1, ref p2);
        }

        internal LineElement CreateLineElement2<T>(_Element Template, T StartPoint, T EndPoint) where T : struct
        {
            Point3d start = (Point3d)(object)StartPoint, end = (Point3d)(object)EndPoint;
            return CreateLineElement2(Template, ref start, ref end);
        }

        internal CellElement CreateCellElement3<T>(string CellName, T Origin, bool TrueScale = true) where T : struct
        {
            Point3d origin = (Point3d)(object)Origin;
            return CreateCellElement3(CellName, ref origin, TrueScale);
        }
    }
}
