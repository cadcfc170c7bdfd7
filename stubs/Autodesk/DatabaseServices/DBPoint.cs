// Stand-in for Autodesk.AutoCAD.DatabaseServices.DBPoint: a point entity.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DBPoint : Entity
    {
        private Geometry.Point3d position;

        public DBPoint() { }
        public DBPoint(Geometry.Point3d position) { this.position = position; }

        public Geometry.Point3d Position { get => position; set { RecordChange(); position = value; } }

        /// <summary>
        /// Moves only position; AutoCAD also transforms Normal.
        /// </summary>
        public override void TransformBy(Geometry.Matrix3d transform) { RecordChange(); position = transform.Transform(position); }
    }
}
