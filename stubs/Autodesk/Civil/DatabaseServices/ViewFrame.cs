// Stand-in for Autodesk.Civil.DatabaseServices.ViewFrame: one sheet's frame along an alignment (AlignmentId) from
// StartStation to EndStation, a rectangle with the corners Corner1..Corner4 in outline order, and the layout sheet
// made from it (Sheet, "layout | sheet", or "No sheet created"). Explode gives its outline as a closed polyline.
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    public class ViewFrame : Entity
    {
        private ObjectId alignmentId;
        private double startStation, endStation;
        private string sheet = "No sheet created";
        private Point2d corner1, corner2, corner3, corner4;

        public ObjectId AlignmentId { get => alignmentId; set { RecordChange(); alignmentId = value; } }
        public double StartStation { get => startStation; set { RecordChange(); startStation = value; } }
        public double EndStation { get => endStation; set { RecordChange(); endStation = value; } }
        public string Sheet { get => sheet; set { RecordChange(); sheet = value ?? ""; } }
        public Point2d Corner1 { get => corner1; set { RecordChange(); corner1 = value; } }
        public Point2d Corner2 { get => corner2; set { RecordChange(); corner2 = value; } }
        public Point2d Corner3 { get => corner3; set { RecordChange(); corner3 = value; } }
        public Point2d Corner4 { get => corner4; set { RecordChange(); corner4 = value; } }

        public override void Explode(DBObjectCollection entitySet)
        {
            var outline = new Polyline();
            foreach (var c in new[] { corner1, corner2, corner3, corner4 }) outline.AddVertexAt(outline.NumberOfVertices, c, 0, 0, 0);
            outline.Closed = true;
            entitySet.Add(outline);
        }
    }
}
