// Stand-in for Autodesk.Civil.DatabaseServices.Structure: a pipe-network structure (manhole, inlet) placed at a point,
// with its part data (name, size name, description) and its reference alignment; Station and Offset are the
// position measured along that alignment (0 when it has none).
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    public class Structure : Entity
    {
        private Point3d position;
        private string name = "", partSizeName = "", partDescription = "";
        private ObjectId refAlignmentId;

        public Point3d Position { get => position; set { RecordChange(); position = value; } }
        public string Name { get => name; set { RecordChange(); name = value ?? ""; } }
        public string PartSizeName { get => partSizeName; set { RecordChange(); partSizeName = value ?? ""; } }
        public string PartDescription { get => partDescription; set { RecordChange(); partDescription = value ?? ""; } }
        public ObjectId RefAlignmentId { get => refAlignmentId; set { RecordChange(); refAlignmentId = value; } }

        [AutodeskHost.HostTransient] public double Station => Measure().station;
        [AutodeskHost.HostTransient] public double Offset => Measure().offset;

        private (double station, double offset) Measure()
        {
            double station = 0, offset = 0;
            if (refAlignmentId.IsValid && !refAlignmentId.IsErased && refAlignmentId.Target is Alignment a)
                a.StationOffset(position.X, position.Y, ref station, ref offset);
            return (station, offset);
        }

        public override void TransformBy(Matrix3d transform) { RecordChange(); position = transform.Transform(position); }
    }
}
