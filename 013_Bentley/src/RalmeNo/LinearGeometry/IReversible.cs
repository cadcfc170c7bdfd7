/*
 * Declares a single Reverse method with no parameters and no result value.
 */
namespace Bentley.RalmeNo.LinearGeometry
{
    public interface IReversible
    {
        void Reverse();
    }
}
