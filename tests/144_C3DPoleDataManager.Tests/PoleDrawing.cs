/*
 * Builds and saves a small Civil 3D drawing for the pole tests, and reads property values back
 * from drawings. Save creates the database, registers the application name used in XData, sets the
 * geolocation, and adds an alignment and two property-set definitions before any entity is tagged.
 * Pole and Set then attach XData and property-set values to each appended entity. Everything is
 * committed in one transaction before the file is written, and Values opens its own transaction to
 * scan model space by definition name.
 */
using System.IO;
using Autodesk.Aec.PropertyData.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace C3DPoleDataManager.Tests
{
    /// <summary>
    /// A drawing made for the tests: coordinate system as given, geographic location (design point 0,0 at
    /// 81.5 W 28.5 N, feet), alignment CL (station 0 at x 0, along +x), property-set definitions "Light Pole Data"
    /// and "Load Center Data"; poles P2 (circle at 100,10 on CL) and P10 (circle at 300,-20 naming alignment SR,
    /// which the drawing lacks); load center LC1 (a COGO point at 500,25 on CL); and a line with no property set.
    /// </summary>
    internal static class PoleDrawing
    {
        /// <summary>
        /// Semicolon-separated name:type pairs, twelve in all. Pole fills seven of them, so Owner,
        /// MaintainingAgency, FoundationType, LuminVolts and LoadCenterNo stay unset; LocationX and
        /// LocationY are the two Real entries and take doubles.
        /// </summary>
        public const string PoleProperties = "PoleNumber:Text;Owner:Text;MaintainingAgency:Text;Type:Text;FoundationType:Text;ArmLength:Text;" +
            "LuminWatts:Text;LuminVolts:Text;CircuitNo:Text;LoadCenterNo:Text;LocationX:Real;LocationY:Real";

        /// <summary>
        /// Returns the path of poles.dwg inside dir after writing it; coordinateSystem becomes the
        /// drawing's Civil coordinate-system code.
        /// </summary>
        public static string Save(string dir, string coordinateSystem)
        {
            string path = Path.Combine(dir, "poles.dwg");
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                CivilDocument.GetCivilDocument(db).Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode = coordinateSystem;
                var apps = (RegAppTable)tr.GetObject(db.RegAppTableId, OpenMode.ForWrite);
                // Registered before any XData is attached, because every XData buffer below opens
                // with this application name (group code 1001), and AutoCAD rejects XData for a
                // name that is not registered.
                apps.Add(new RegAppTableRecord { Name = "ZalroRa" });
                var msId = SymbolUtilityServices.GetBlockModelSpaceId(db);
                var ms = (BlockTableRecord)tr.GetObject(msId, OpenMode.ForWrite);
                // HorizontalUnitScale 0.3048 is metres per foot, so drawing units are read as
                // feet; the reference point is given as longitude, latitude.
                new GeoLocationData { BlockTableRecordId = msId, DesignPoint = Point3d.Origin, ReferencePoint = new Point3d(-81.5, 28.5, 0), HorizontalUnitScale = 0.3048 }.PostToDb();
                ms.AppendEntity(new Alignment { Name = "CL", StartPoint = new Point2d(0, 0), EndPoint = new Point2d(2000, 0) });

                var defs = new DictionaryPropertySetDefinitions(db);
                defs.AddNewRecord("Light Pole Data", new PropertySetDefinition { Properties = PoleProperties });
                defs.AddNewRecord("Load Center Data", new PropertySetDefinition { Properties = "Number:Text" });

                // P2 sits on the positive-y side of CL and P10 on the negative side.
                Pole(ms, defs, "P2", 100, 10, "CL", "715-1-11", "ALUMINUM", "250");
                Pole(ms, defs, "P10", 300, -20, "SR", "715-1-12", "CONCRETE", "150");

                var lc = new CogoPoint { Location = new Point3d(500, 25, 0) };
                ms.AppendEntity(lc);
                // XData is set only after AppendEntity, so the point already belongs to model
                // space; each code 1000 entry holds a key=value string.
                lc.XData = new ResultBuffer(new TypedValue(1001, "ZalroRa"), new TypedValue(1000, "PayItem=639-1-122"), new TypedValue(1000, "AlignmentName=CL"));
                Set(lc, defs, "Load Center Data", ("Number", "LC1"));

                ms.AppendEntity(new Line(new Point3d(0, 50, 0), new Point3d(10, 50, 0)));
                // Commit comes before SaveAs so that the saved file holds every object added
                // above.
                tr.Commit();
                db.SaveAs(path, DwgVersion.Current);
            }
            return path;
        }

        private static void Pole(BlockTableRecord ms, DictionaryPropertySetDefinitions defs, string number, double x, double y, string alignment, string payItem, string type, string watts)
        {
            // A radius-2 circle lying flat in the XY plane marks the pole.
            var pole = new Circle(new Point3d(x, y, 0), Vector3d.ZAxis, 2);
            ms.AppendEntity(pole);
            pole.XData = new ResultBuffer(new TypedValue(1001, "ZalroRa"), new TypedValue(1000, "PayItem=" + payItem), new TypedValue(1000, "AlignmentName=" + alignment));
            Set(pole, defs, "Light Pole Data", ("PoleNumber", number), ("Type", type), ("ArmLength", "15"), ("LuminWatts", watts),
                ("CircuitNo", "A"), ("LocationX", x), ("LocationY", y));
        }

        private static void Set(Autodesk.AutoCAD.DatabaseServices.Entity entity, DictionaryPropertySetDefinitions defs, string definition, params (string name, object value)[] values)
        {
            // The definition is looked up by name, so Save must add it first. The loop then writes
            // every pair into each property set on the entity, which here is only the one just
            // added, because each entity gets a single Set call.
            PropertyDataServices.AddPropertySet(entity, defs.GetAt(definition));
            foreach (ObjectId id in PropertyDataServices.GetPropertySets(entity))
            {
                var set = (PropertySet)id.GetObject(OpenMode.ForWrite);
                // Each name is turned into its property id before the value is stored; values keep
                // their own type, so LocationX gets a double and the rest get strings.
                foreach (var (name, value) in values) set.SetAt(set.PropertyNameToId(name), value);
            }
        }

        /// <summary>The values of the named property of every set of that definition in the active drawing.</summary>
        public static string[] Values(Database db, string definition, string property)
        {
            var result = new System.Collections.Generic.List<string>();
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                // Every model-space entity is visited; entities with no property set, such as the
                // plain line, add nothing.
                foreach (ObjectId id in ms)
                    foreach (ObjectId setId in PropertyDataServices.GetPropertySets(tr.GetObject(id, OpenMode.ForRead)))
                    {
                        var set = (PropertySet)setId.GetObject(OpenMode.ForRead);
                        // Sets of other definitions are skipped by name match. Each matching set
                        // adds one string, so on the saved drawing "Light Pole Data" with
                        // PoleNumber gives two entries, P2 and P10.
                        if (set.PropertySetDefinitionName == definition) result.Add(set.GetAt(set.PropertyNameToId(property)).ToString());
                    }
            }
            return result.ToArray();
        }
    }
}
