/*
 * Adds a read-only Area property to the closed-linear contract inherited from ILinearClosed.
 */
namespace Bentley.RalmeNo.LinearGeometry
{
    public interface ILinearClosedPrimitive : ILinearClosed
    {
        double Area { get; }
    }
}
