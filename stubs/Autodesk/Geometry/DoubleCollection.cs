// Stand-in for Autodesk.AutoCAD.Geometry.DoubleCollection: a list of numbers.
namespace Autodesk.AutoCAD.Geometry
{
    public class DoubleCollection : System.Collections.Generic.List<double>
    {
    }
}
