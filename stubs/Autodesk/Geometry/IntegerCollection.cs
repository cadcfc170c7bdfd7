// Stand-in for Autodesk.AutoCAD.Geometry.IntegerCollection: a list of integers (viewport numbers of transients).
namespace Autodesk.AutoCAD.Geometry
{
    public class IntegerCollection : System.Collections.Generic.List<int>
    {
        public IntegerCollection() { }
        public IntegerCollection(int[] values) : base(values) { }
    }
}
