// Stand-in for Autodesk.Civil.DatabaseServices.Pipe: a pipe-network pipe from its start point to its end point,
// with its part data (name, size name, cross-section shape, inner diameter or width) and the structures at its ends.
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    public class Pipe : Entity
    {
        private Point3d startPoint, endPoint;
        private string name = "", partSizeName = "";
        private SweptShapeType crossSectionalShape = SweptShapeType.Circular;
        private double innerDiameterOrWidth;
        private ObjectId startStructureId, endStructureId;

        public Point3d StartPoint { get => startPoint; set { RecordChange(); startPoint = value; } }
        public Point3d EndPoint { get => endPoint; set { RecordChange(); endPoint = value; } }
        public string Name { get => name; set { RecordChange(); name = value ?? ""; } }
        public string PartSizeName { get => partSizeName; set { RecordChange(); partSizeName = value ?? ""; } }
        public SweptShapeType CrossSectionalShape { get => crossSectionalShape; set { RecordChange(); crossSectionalShape = value; } }
        public double InnerDiameterOrWidth { get => innerDiameterOrWidth; set { RecordChange(); innerDiameterOrWidth = value; } }
        public ObjectId StartStructureId { get => startStructureId; set { RecordChange(); startStructureId = value; } }
        public ObjectId EndStructureId { get => endStructureId; set { RecordChange(); endStructureId = value; } }

        /// <summary>The 3D length from the start point to the end point.</summary>
        [AutodeskHost.HostTransient] public double Length3DCenterToCenter => startPoint.DistanceTo(endPoint);

        public override void TransformBy(Matrix3d transform)
        {
            RecordChange();
            startPoint = transform.Transform(startPoint);
            endPoint = transform.Transform(endPoint);
        }
    }
}
