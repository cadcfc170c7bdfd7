// The point selection of an element in the form the geometry model calls it: no stroking steps, the point-to-point
// tolerance as the overloads without one use (Base.__TOL__).
namespace Bentley.RalmeNo.LinearGeometry
{
    public abstract partial class LinearElement
    {
        public LinearPointCollection GetLinearPointCollectionBySelection(PointSelectionOption pointSelection)
        {
            return GetLinearPointCollectionBySelection(pointSelection, 0.0, 0.0, 0.0, Base.__TOL__);
        }
    }
}
