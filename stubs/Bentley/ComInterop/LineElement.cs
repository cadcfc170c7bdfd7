// Stand-in for the host's COM line element under the interop's older namespace (MicroStationDGN.LineElement): the same stand-in
// objects as Bentley.Interop.MicroStationDGN.LineElement, whose members it carries (internal, as that one is), and the
// members 222_SuperSection measures lines with.
namespace MicroStationDGN
{
    internal interface LineElement : Bentley.Interop.MicroStationDGN.LineElement
    {
        Point3d StartPoint { get; }
        Point3d EndPoint { get; }
        Point3d[] GetIntersectionPointsOnIntersector(Element Intersector, Matrix3d Projection);
    }
}
