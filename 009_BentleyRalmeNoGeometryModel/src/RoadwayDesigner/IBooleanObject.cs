/*
 * Hands out its mesh surface entities and accepts back a list of boolean result surfaces.
 */
namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    using System.Collections.Generic;

    public interface IBooleanObject
    {
        void ApplyBooleanResultToObject(IList<MeshSurfaceEntity> booleanResultSurfaces);

        IEnumerable<MeshSurfaceEntity> GetMeshSurfaceEntities();
    }
}
