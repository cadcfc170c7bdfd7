// Stand-in for Autodesk.AutoCAD.DatabaseServices.PolygonMesh: a polygon mesh.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class PolygonMesh : Entity
    {
        public PolygonMesh() { }
    }
}
