// Stand-in for Autodesk.AutoCAD.DatabaseServices.Face: a 3D face of four corners (vertex 0 to 3).
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Face : Entity
    {
        private Point3d vertex0, vertex1, vertex2, vertex3;

        public Face() { }

        public Point3d Vertex0 { get => vertex0; set { RecordChange(); vertex0 = value; } }
        public Point3d Vertex1 { get => vertex1; set { RecordChange(); vertex1 = value; } }
        public Point3d Vertex2 { get => vertex2; set { RecordChange(); vertex2 = value; } }
        public Point3d Vertex3 { get => vertex3; set { RecordChange(); vertex3 = value; } }

        /// <summary>The corner 0 to 3; another index throws.</summary>
        public Point3d GetVertexAt(short vertexIndex)
        {
            switch (vertexIndex)
            {
                case 0: return vertex0;
                case 1: return vertex1;
                case 2: return vertex2;
                case 3: return vertex3;
                default: throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidIndex");
            }
        }
    }
}
