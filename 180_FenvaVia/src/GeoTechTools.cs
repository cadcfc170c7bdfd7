using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Autodesk.Aec.PropertyData.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using PELTELIN.CADD.Common.Xml;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace FenvaVia
{
    /// <summary>
    /// The drawing work behind the geotechnical tools: checks of the borehole XML data against the drawing, and
    /// placing the borings (2D blocks, 3D strata, sample lines, groups).
    /// </summary>
    public static class GeoTechTools
    {
        private static Document Doc => Application.DocumentManager.MdiActiveDocument;

        private static double Number(string text) =>
            double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out double v) ? v : double.NaN;

        /// <summary>The drawing's coordinate system code; empty when none is set.</summary>
        public static string GetCoordinateSystem() =>
            CivilApplication.ActiveDocument.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode ?? "";

        /// <summary>The folder of the active drawing (where the borehole file is looked for first).</summary>
        public static string GetPath()
        {
            string name = Doc?.Name ?? "";
            try { return Path.GetDirectoryName(name) ?? ""; } catch { return ""; }
        }

        /// <summary>
        /// The boreholes whose location lacks a key attribute (state plane zone, vertical datum): one list a
        /// borehole (its id, then the missing attributes); null when none lacks any.
        /// </summary>
        public static List<List<string>> CheckLocationInfo(BoreHolesXMLData boreHolesXMLData)
        {
            var missing = new List<List<string>>();
            foreach (BoreHole bh in boreHolesXMLData.BoreHoles)
            {
                var row = new List<string> { bh.BoreholeId };
                if (string.IsNullOrWhiteSpace(bh.Location.StatePlaneZone)) row.Add("StatePlaneZone");
                if (string.IsNullOrWhiteSpace(bh.Location.VerticalDatum)) row.Add("VerticalDatum");
                if (row.Count > 1) missing.Add(row);
            }
            return missing.Count == 0 ? null : missing;
        }

        /// <summary>Each alignment the file names must be in the drawing; else an error naming it.</summary>
        public static void ValidateAlignments(string xmlFilePath)
        {
            var names = GetAlignmentNames();
            foreach (BoreHole bh in BoreHolesXMLData.DeserializeBoreHolesXMLFile(xmlFilePath).BoreHoles)
                if (bh.Alignment != "" && !names.Contains(bh.Alignment))
                    throw new InvalidOperationException("Alignment " + bh.Alignment + " of borehole " + bh.BoreholeId + " is not in the drawing.");
        }

        /// <summary>
        /// The boreholes whose coordinates (easting, northing, elevation) are missing or not numbers: one list a
        /// borehole (its id, then the bad attributes); null when all are present.
        /// </summary>
        public static List<List<string>> ConvertLocationXML(string xmlFilePath, BoreHolesXMLData boreHolesXMLData)
        {
            var missing = new List<List<string>>();
            foreach (BoreHole bh in boreHolesXMLData.BoreHoles)
            {
                var row = new List<string> { bh.BoreholeId };
                if (double.IsNaN(Number(bh.Location.Easting))) row.Add("Easting");
                if (double.IsNaN(Number(bh.Location.Northing))) row.Add("Northing");
                if (double.IsNaN(Number(bh.Location.Elevation))) row.Add("Elevation");
                if (row.Count > 1) missing.Add(row);
            }
            return missing.Count == 0 ? null : missing;
        }

        /// <summary>The surfaces of the drawing's model space.</summary>
        public static List<Autodesk.Civil.DatabaseServices.Surface> GetSurfaces()
        {
            var db = Doc.Database;
            var surfaces = new List<Autodesk.Civil.DatabaseServices.Surface>();
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                foreach (ObjectId id in ms)
                    if (tr.GetObject(id, OpenMode.ForRead) is Autodesk.Civil.DatabaseServices.Surface s) surfaces.Add(s);
                tr.Commit();
            }
            return surfaces;
        }

        /// <summary>The names of the drawing's alignments.</summary>
        public static List<string> GetAlignmentNames() => Labeling.GetAlignments();

        /// <summary>"Using XML Data" when every borehole names its alignment, "Select Alignment" when none does, else "Mixed".</summary>
        public static string CheckAlignmentInData(BoreHolesXMLData boreHolesXMLData)
        {
            int named = boreHolesXMLData.BoreHoles.Count(b => b.Alignment != "");
            if (named > 0 && named == boreHolesXMLData.BoreHoles.Count) return "Using XML Data";
            return named == 0 ? "Select Alignment" : "Mixed";
        }

        private static ObjectId AddToModelSpace(Transaction tr, Database db, Autodesk.AutoCAD.DatabaseServices.Entity entity)
        {
            var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite);
            ObjectId id = ms.AppendEntity(entity);
            tr.AddNewlyCreatedDBObject(entity, true);
            return id;
        }

        /// <summary>Inserts the block named after each borehole's type at its easting / northing, at the given scale.</summary>
        public static ObjectIdCollection Place2DBorehole(BoreHolesXMLData boreHolesXMLData, double blockScale)
        {
            var ids = new ObjectIdCollection();
            var db = Doc.Database;
            using (Doc.LockDocument())
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                var bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead);
                foreach (BoreHole bh in boreHolesXMLData.BoreHoles)
                {
                    if (!bt.Has(bh.Type)) throw new InvalidOperationException("Block " + bh.Type + " is not in the drawing.");
                    var br = new BlockReference(new Point3d(Number(bh.Location.Easting), Number(bh.Location.Northing), 0), bt[bh.Type]);
                    br.ScaleFactors = new Scale3d(blockScale);
                    ids.Add(AddToModelSpace(tr, db, br));
                }
                tr.Commit();
            }
            return ids;
        }

        /// <summary>
        /// Draws each borehole's strata as 3D segments (layer Geotech_Strata_em) down from its top: the named
        /// surface's elevation at the boring when the surface is used, else the boring's own elevation. A
        /// surface that is not in the drawing adds an error and the boring's elevation is used.
        /// </summary>
        public static ObjectIdCollection Place3DBorehole(BoreHolesXMLData boreHolesXMLData, CheckBox useSurface, string surfaceName, List<string> errors)
        {
            var ids = new ObjectIdCollection();
            var db = Doc.Database;
            var surface = useSurface.Checked ? GetSurfaces().FirstOrDefault(s => s.Name == surfaceName) : null;
            using (Doc.LockDocument())
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                foreach (BoreHole bh in boreHolesXMLData.BoreHoles)
                {
                    double x = Number(bh.Location.Easting), y = Number(bh.Location.Northing), top = Number(bh.Location.Elevation);
                    if (useSurface.Checked)
                    {
                        if (surface == null) errors.Add("Borehole " + bh.BoreholeId + ": surface " + surfaceName + " not found");
                        else top = surface.FindElevationAtXY(x, y);
                    }
                    double from = 0;
                    foreach (Stratum stratum in bh.Strata.Where(s => !double.IsNaN(s.Depth)).OrderBy(s => s.Depth))
                    {
                        var body = new Polyline3d { Layer = "Geotech_Strata_em" };
                        ids.Add(AddToModelSpace(tr, db, body));
                        foreach (double d in new[] { from, stratum.Depth })
                        {
                            var v = new PolylineVertex3d(new Point3d(x, y, top - d));
                            body.AppendVertex(v);
                            tr.AddNewlyCreatedDBObject(v, true);
                        }
                        from = stratum.Depth;
                    }
                }
                tr.Commit();
            }
            return ids;
        }

        /// <summary>Puts the objects in one new unnamed group.</summary>
        public static void GroupItems(ObjectIdCollection objectIdCollection)
        {
            var db = Doc.Database;
            using (Doc.LockDocument())
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                var groups = (DBDictionary)tr.GetObject(db.GroupDictionaryId, OpenMode.ForWrite);
                var group = new Group("Boreholes", true);
                groups.SetAt("*", group);
                tr.AddNewlyCreatedDBObject(group, true);
                group.InsertAt(0, objectIdCollection);
                tr.Commit();
            }
        }

        public static void Regen() => Doc.Editor.Regen();

        /// <summary>Sample lines at each borehole, on the alignment it names.</summary>
        public static void SetSampleLineData(BoreHolesXMLData boreHolesXMLData, double left, double right, string surfaceName)
        {
            foreach (var byAlignment in boreHolesXMLData.BoreHoles.GroupBy(b => b.Alignment))
                SetSampleLines(byAlignment, byAlignment.Key, left, right);
        }

        /// <summary>Sample lines at each borehole, on the given alignment.</summary>
        public static void SetSampleLineData(BoreHolesXMLData boreHolesXMLData, string alignmentName, double left, double right, string surfaceName) =>
            SetSampleLines(boreHolesXMLData.BoreHoles, alignmentName, left, right);

        /// <summary>
        /// A sample line across the alignment at each boring's station (from its position), from the left offset
        /// to the right one, on layer Geotech_SampleLines.
        /// </summary>
        private static void SetSampleLines(IEnumerable<BoreHole> boreHoles, string alignmentName, double left, double right)
        {
            Alignment alignment = GetAlignmentByName(alignmentName);
            var db = Doc.Database;
            using (Doc.LockDocument())
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                foreach (BoreHole bh in boreHoles)
                {
                    double station = 0, offset = 0, lx = 0, ly = 0, rx = 0, ry = 0;
                    alignment.StationOffset(Number(bh.Location.Easting), Number(bh.Location.Northing), ref station, ref offset);
                    alignment.PointLocation(station, -left, ref lx, ref ly);
                    alignment.PointLocation(station, right, ref rx, ref ry);
                    AddToModelSpace(tr, db, new Line(new Point3d(lx, ly, 0), new Point3d(rx, ry, 0)) { Layer = "Geotech_SampleLines" });
                }
                tr.Commit();
            }
        }

        /// <summary>The id of the named property-set definition; Null when the drawing has none by that name.</summary>
        public static ObjectId GetPropertySetDefinitionIdByName(string name)
        {
            var dict = new DictionaryPropertySetDefinitions(Doc.Database);
            return dict.Has(name) ? dict.GetAt(name) : ObjectId.Null;
        }

        /// <summary>The drawing's alignment of that name; null when there is none.</summary>
        public static Alignment GetAlignmentByName(string name)
        {
            foreach (ObjectId id in CivilApplication.ActiveDocument.GetAlignmentIds())
                if (id.GetObject(OpenMode.ForRead) is Alignment a && a.Name == name) return a;
            return null;
        }
    }
}
