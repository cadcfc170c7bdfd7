/*
 * Creates mesh surface entities, either from a mesh element or from a name and an existing
 * surface.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Geometry;

    public interface IMeshSurfaceEntityFactory
    {
        MeshSurfaceEntity CreateMeshSurfaceEntity(MeshElement mesh);

        MeshSurfaceEntity CreateNamedMeshSurfaceEntity(string name, MeshSurfaceEntity existingSurface);
    }
}
