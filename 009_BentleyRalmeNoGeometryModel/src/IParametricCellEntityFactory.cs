/*
 * Creates parametric cell entities from a cell element, or from a name and an existing entity.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Geometry.ParametricCell;

    public interface IParametricCellEntityFactory
    {
        ParametricCellEntity CreateParametricCellEntity(ParametricCellElement PCelement);

        ParametricCellEntity CreateNamedParametricCellEntity(string name, ParametricCellEntity existingPCelement);
    }
}
