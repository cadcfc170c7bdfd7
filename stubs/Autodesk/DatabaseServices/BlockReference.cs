// Stand-in for Autodesk.AutoCAD.DatabaseServices.BlockReference: an insert of a block definition at a position,
// with scale factors and rotation. Explode gives copies of the block's entities placed as the insert shows them.
using Autodesk.AutoCAD.Geometry;
using AutodeskHost;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class BlockReference : Entity
    {
        private Point3d position;
        private ObjectId blockTableRecord;
        private double scaleX = 1, scaleY = 1, scaleZ = 1;
        private double rotation;

        public BlockReference() { }

        public BlockReference(Point3d position, ObjectId blockTableRecord)
        {
            this.position = position;
            this.blockTableRecord = blockTableRecord;
        }

        public Point3d Position { get => position; set { RecordChange(); position = value; } }
        public ObjectId BlockTableRecord { get => blockTableRecord; set { RecordChange(); blockTableRecord = value; } }
        public double Rotation { get => rotation; set { RecordChange(); rotation = value; } }
        public double ScaleX { get => scaleX; set { RecordChange(); scaleX = value; } }
        public double ScaleY { get => scaleY; set { RecordChange(); scaleY = value; } }
        public double ScaleZ { get => scaleZ; set { RecordChange(); scaleZ = value; } }

        [HostTransient]
        public Scale3d ScaleFactors
        {
            get => new Scale3d(scaleX, scaleY, scaleZ);
            set { RecordChange(); scaleX = value.X; scaleY = value.Y; scaleZ = value.Z; }
        }

        [HostTransient]
        public string Name => (blockTableRecord.Target as BlockTableRecord)?.Name ?? "";

        /// <summary>From block coordinates to the drawing: scale (about the block origin, X factor for
        /// uniform scale), turn about Z, then move to the position.</summary>
        [HostTransient]
        public Matrix3d BlockTransform
        {
            get
            {
                var origin = (blockTableRecord.Target as BlockTableRecord)?.Origin ?? Point3d.Origin;
                return Matrix3d.Displacement(position - Point3d.Origin)
                     * Matrix3d.Rotation(rotation, Vector3d.ZAxis, Point3d.Origin)
                     * Matrix3d.Scaling(scaleX, Point3d.Origin)
                     * Matrix3d.Displacement(Point3d.Origin - origin);
            }
        }

        public override void TransformBy(Matrix3d transform)
        {
            RecordChange();
            position = transform.Transform(position);
        }

        /// <summary>Adds a copy of each entity of the block, moved into place; the copies are in no database.</summary>
        /// <summary>The reference's attributes (objects it owns).</summary>
        public AttributeCollection AttributeCollection => new AttributeCollection(this);

        public override void Explode(DBObjectCollection entitySet)
        {
            var btr = blockTableRecord.Target as BlockTableRecord;
            if (btr == null) throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectId);
            var m = BlockTransform;
            foreach (ObjectId id in btr)
            {
                var piece = (Entity)((Entity)id.Target).Clone();
                piece.TransformBy(m);
                entitySet.Add(piece);
            }
        }
    }
}
