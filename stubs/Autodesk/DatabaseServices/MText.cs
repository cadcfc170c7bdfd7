// Stand-in for Autodesk.AutoCAD.DatabaseServices.MText: a block of formatted text (mtext) at a location.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class MText : Entity
    {
        private string contents = "";
        private double textHeight = 0.2, rotation, width;
        private Point3d location;
        private ObjectId textStyleId;

        public MText() { }

        public string Contents { get => contents; set { RecordChange(); contents = value ?? ""; } }
        /// <summary>The contents without format codes (the stand-in keeps plain text).</summary>
        [AutodeskHost.HostTransient]
        public string Text => contents;
        public double TextHeight { get => textHeight; set { RecordChange(); textHeight = value; } }
        public double Rotation { get => rotation; set { RecordChange(); rotation = value; } }
        public double Width { get => width; set { RecordChange(); width = value; } }
        public Point3d Location { get => location; set { RecordChange(); location = value; } }
        public ObjectId TextStyleId { get => textStyleId; set { RecordChange(); textStyleId = value; } }

        public override void TransformBy(Matrix3d transform) { RecordChange(); location = location.TransformBy(transform); }
    }
}
