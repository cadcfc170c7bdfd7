// Stand-in for Autodesk.AutoCAD.DatabaseServices.GeoLocationData: a drawing's geographic location, one per
// drawing (Database.GeoDataObject). No map projection is rebuilt: the design point (drawing units) sits at the
// reference point (longitude X, latitude Y, degrees), and other points are placed on a sphere of the earth's
// mean radius around it (HorizontalUnitScale: metres per drawing unit), which is close near the reference point.
using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class GeoLocationData : DBObject
    {
        internal const string Key = "ACAD_GEOGRAPHICDATA";
        private const double Radius = 6371008.8;
        private Point3d designPoint, referencePoint;
        private double horizontalUnitScale = 1;
        private ObjectId blockTableRecordId;

        public Point3d DesignPoint { get => designPoint; set { RecordChange(); designPoint = value; } }
        public Point3d ReferencePoint { get => referencePoint; set { RecordChange(); referencePoint = value; } }
        public double HorizontalUnitScale { get => horizontalUnitScale; set { RecordChange(); horizontalUnitScale = value; } }
        public ObjectId BlockTableRecordId { get => blockTableRecordId; set { RecordChange(); blockTableRecordId = value; } }

        /// <summary>Files this location as its drawing's (that of BlockTableRecordId); one a drawing.</summary>
        public ObjectId PostToDb()
        {
            var db = blockTableRecordId.Database ?? throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.NotInDatabase);
            var named = (DBDictionary)db.NamedObjectsDictionaryId.GetObject(OpenMode.ForWrite);
            return named.SetAt(Key, this);
        }

        private double Cos => Math.Cos(referencePoint.Y * Math.PI / 180);

        public Point3d TransformToLonLatAlt(Point3d point)
        {
            double dx = (point.X - designPoint.X) * horizontalUnitScale, dy = (point.Y - designPoint.Y) * horizontalUnitScale;
            return new Point3d(referencePoint.X + dx / (Radius * Cos) * 180 / Math.PI, referencePoint.Y + dy / Radius * 180 / Math.PI,
                referencePoint.Z + (point.Z - designPoint.Z) * horizontalUnitScale);
        }

        public Point3d TransformFromLonLatAlt(Point3d point)
        {
            double dx = (point.X - referencePoint.X) * Math.PI / 180 * Radius * Cos, dy = (point.Y - referencePoint.Y) * Math.PI / 180 * Radius;
            return new Point3d(designPoint.X + dx / horizontalUnitScale, designPoint.Y + dy / horizontalUnitScale,
                designPoint.Z + (point.Z - referencePoint.Z) / horizontalUnitScale);
        }
    }
}
