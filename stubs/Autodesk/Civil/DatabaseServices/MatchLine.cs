// Stand-in for Autodesk.Civil.DatabaseServices.MatchLine: the line where two view frames of a group meet, across an
// alignment (AlignmentId) at Station, from FirstPoint to SecondPoint. Explode gives it as a line.
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    public class MatchLine : Entity
    {
        private ObjectId alignmentId;
        private double station;
        private Point2d firstPoint, secondPoint;

        public ObjectId AlignmentId { get => alignmentId; set { RecordChange(); alignmentId = value; } }
        public double Station { get => station; set { RecordChange(); station = value; } }
        public Point2d FirstPoint { get => firstPoint; set { RecordChange(); firstPoint = value; } }
        public Point2d SecondPoint { get => secondPoint; set { RecordChange(); secondPoint = value; } }

        public override void Explode(DBObjectCollection entitySet) =>
            entitySet.Add(new Line(new Point3d(firstPoint.X, firstPoint.Y, 0), new Point3d(secondPoint.X, secondPoint.Y, 0)));
    }
}
