// Stand-in for Autodesk.AutoCAD.DatabaseServices.MText: a block of formatted text (mtext) at a location.
using System.Linq;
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

        /// <summary>The four corners of the text's box, from the top-left insertion: top left, top right, bottom
        /// left, bottom right; the box is Width wide and one TextHeight a line tall, turned by Rotation.</summary>
        public Point3dCollection GetBoundingPoints() => new Point3dCollection(Corners(width));

        /// <summary>The corners of the box the text itself fills (its geometric extents): as wide as its longest
        /// line, a character as wide as TextHeight.</summary>
        internal Point3d[] TextCorners() => Corners(Lines().Max(l => l.Length) * textHeight);

        /// <summary>The lines of the contents ("\\P" or a line feed breaks a line).</summary>
        private string[] Lines() => contents.Split(new[] { "\\P", "\r\n", "\n" }, System.StringSplitOptions.None);

        private Point3d[] Corners(double w) => AutodeskHost.PlanIntersection.TurnedBox(location, rotation, w, -textHeight * Lines().Length, 0);

        public override void TransformBy(Matrix3d transform) { RecordChange(); location = location.TransformBy(transform); }
    }
}
