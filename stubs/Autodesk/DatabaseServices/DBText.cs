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
        public Vector3d Normal { get => normal; set { RecordChange(); normal = value; } }
        public double Thickness { get => thickness; set { RecordChange(); thickness = value; } }
        public TextHorizontalMode HorizontalMode { get => horizontalMode; set { RecordChange(); horizontalMode = value; } }
        public TextVerticalMode VerticalMode { get => verticalMode; set { RecordChange(); verticalMode = value; } }
        public double WidthFactor { get => widthFactor; set { RecordChange(); widthFactor = value; } }
        public bool IsMirroredInX { get => isMirroredInX; set { RecordChange(); isMirroredInX = value; } }
        public bool IsMirroredInY { get => isMirroredInY; set { RecordChange(); isMirroredInY = value; } }
        public double Oblique { get => oblique; set { RecordChange(); oblique = value; } }
        private Vector3d normal = new Vector3d(0, 0, 1);
        private double thickness, widthFactor = 1, oblique;
        private TextHorizontalMode horizontalMode;
        private TextVerticalMode verticalMode;
        private bool isMirroredInX, isMirroredInY;

        /// <summary>
        /// Only Position is transformed here, and Height, Rotation, Normal and the alignment point
        /// keep their values, whereas AutoCAD's DBText.TransformBy scales, turns and moves the
        /// whole text.
        /// </summary>
        public override void TransformBy(Matrix3d transform) => Position = transform.Transform(position);

        /// <summary>The corners of the box the text fills (its geometric extents), from its position on the
        /// baseline: a character Height × WidthFactor wide, one Height tall, turned by Rotation.</summary>
        internal Point3d[] TextCorners() => AutodeskHost.PlanIntersection.TurnedBox(position, rotation, textString.Length * height * widthFactor, 0, height);
    }
}
