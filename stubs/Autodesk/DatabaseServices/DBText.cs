// Stand-in for Autodesk.AutoCAD.DatabaseServices.DBText: a single line of text.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DBText : Entity
    {
        private Point3d position;
        private string textString = "";
        private double height = 0.2;
        private double rotation;
        private ObjectId textStyleId;

        public Point3d Position { get => position; set { RecordChange(); position = value; } }
        public string TextString { get => textString; set { RecordChange(); textString = value; } }
        public double Height { get => height; set { RecordChange(); height = value; } }
        public double Rotation { get => rotation; set { RecordChange(); rotation = value; } }
        public ObjectId TextStyleId { get => textStyleId; set { RecordChange(); textStyleId = value; } }

        public override void TransformBy(Matrix3d transform) => Position = transform.Transform(position);
    }
}
