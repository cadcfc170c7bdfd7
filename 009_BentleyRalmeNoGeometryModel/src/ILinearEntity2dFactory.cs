/*
 * Creates a 2D linear entity from a LinearElement.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.LinearGeometry;

    public interface ILinearEntity2dFactory
    {
        LinearEntity2d CreateLinearEntity2d(LinearElement linearElement);
    }
}
