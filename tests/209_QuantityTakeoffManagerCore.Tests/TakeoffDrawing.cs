/*
 * Builds the fixture for the takeoff tests: a unique temp folder with a two-item pay-item catalog,
 * and a DWG with alignments CL and SR plus lines tagged through XData. The constructor writes the
 * catalog. Save or SaveWithBlock writes the drawing from entities that Tagged builds, and Dispose
 * deletes the folder. Catalog formulas multiply element length by the QF parameter, so expected
 * quantities are length times 2 for sod and length times 1 for curb, unless a QF override is
 * given.
 */
using System;
using System.IO;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Alignment = Autodesk.Civil.DatabaseServices.Alignment;

namespace QuantityTakeoffManagerCore.Tests
{
    /// <summary>A folder with a pay-item catalog (AECMERGE.xml) and a drawing of tagged elements along alignment CL.</summary>
    internal sealed class TakeoffDrawing : IDisposable
    {
        /// <summary>
        /// The "N" format gives a 32-digit GUID with no hyphens, so each instance gets its own
        /// folder.
        /// </summary>
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "qto-" + Guid.NewGuid().ToString("N"));
        public string Drawing => Path.Combine(Dir, "takeoff.dwg");
        public string Catalog => Path.Combine(Dir, "AECMERGE.xml");

        /// <summary>
        /// Unknown is never written into the catalog and is used to test the not-found path.
        /// </summary>
        public const string Sod = "0570 1 2", Curb = "0520 1 10", Unknown = "0999 9 9";

        public TakeoffDrawing()
        {
            Directory.CreateDirectory(Dir);
            // Sod: SY with QF 2; Curb: LF with QF 1. Both use the formula ELEMENT_LENGTH*QF.
            File.WriteAllText(Catalog,
                "<PayItems>" +
                Item(Sod, "PERFORMANCE TURF, SOD", "SY", "(A,SY,ELEMENT_LENGTH*QF)", "<Adhoc Name=\"QF\" Value=\"2\"/>") +
                Item(Curb, "CONCRETE CURB", "LF", "(A,LF,ELEMENT_LENGTH*QF)", "<Adhoc Name=\"QF\" Value=\"1\"/>") +
                "</PayItems>");
        }

        /// <summary>
        /// Builds one PayItem element; the arguments are inserted into the markup as they are.
        /// </summary>
        private static string Item(string id, string description, string unit, string computeMethod, string adhocs) =>
            $"<PayItem><PayItemID><ID>{id}</ID><Type>Standard</Type></PayItemID><GroupId>1</GroupId><SpecBookVersion>2024</SpecBookVersion>" +
            $"<PayItemDescription>{description}</PayItemDescription><UnitOfMeasure units=\"{unit}\"/><ComputeMethod>{computeMethod}</ComputeMethod>" +
            $"<ComputeMethodDescription>by formula</ComputeMethodDescription><Adhocs>{adhocs}</Adhocs></PayItem>";

        /// <summary>Saves the drawing: alignments CL (station 0 at x 0, along +x) and SR, and the given elements.</summary>
        public string Save(params Entity[] elements) => SaveWithBlock(null, elements);

        /// <summary>As Save, with a block "TURF" of the given entities inserted at (200, 0) when they are given.</summary>
        public string SaveWithBlock(Entity[] blockEntities, params Entity[] elements)
        {
            // A new database with default objects and no document, built only to be saved as the
            // test drawing.
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                // XData can only carry application names registered in the RegApp table, so the
                // three names Tagged uses are added first.
                var apps = (RegAppTable)tr.GetObject(db.RegAppTableId, OpenMode.ForWrite);
                foreach (var app in new[] { "ZalroRa", "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaParameters" })
                    apps.Add(new RegAppTableRecord { Name = app });
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite);
                // CL runs from (0,0) to (2000,0); SR runs parallel 500 units above it.
                ms.AppendEntity(new Alignment { Name = "CL", StartPoint = new Point2d(0, 0), EndPoint = new Point2d(2000, 0) });
                ms.AppendEntity(new Alignment { Name = "SR", StartPoint = new Point2d(0, 500), EndPoint = new Point2d(2000, 500) });
                foreach (var e in elements) ms.AppendEntity(e);
                if (blockEntities != null)
                {
                    var blocks = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForWrite);
                    var block = new BlockTableRecord { Name = "TURF" };
                    // The block record is added to the block table before its entities are
                    // appended.
                    var blockId = blocks.Add(block);
                    foreach (var e in blockEntities) block.AppendEntity(e);
                    // The insert at (200, 0) shifts every block entity by +200 in x.
                    ms.AppendEntity(new BlockReference(new Point3d(200, 0, 0), blockId));
                }
                // The transaction is committed before SaveAs; the file at Drawing is overwritten
                // on each save.
                tr.Commit();
                db.SaveAs(Drawing, DwgVersion.Current);
            }
            return Drawing;
        }

        /// <summary>A line tagged by the entity manager (on the alignment named) and carrying the pay items, with
        /// formula-parameter overrides when given (pay item, then name/value pairs).</summary>
        public static Line Tagged(Point3d from, Point3d to, string alignment, string[] payItems, params object[] overrides)
        {
            var line = new Line(from, to);
            // The ZalroRa record holds only the first pay item, the alignment name and a fixed
            // adhoc string; the AeccUiQTOEntityPayItemData record then lists every pay item.
            var values = new System.Collections.Generic.List<TypedValue>
            {
                new TypedValue(1001, "ZalroRa"), new TypedValue(1000, "PayItem=" + payItems[0]),
                new TypedValue(1000, "AlignmentName=" + alignment), new TypedValue(1000, "adhoc=\"CONST. PHASE\",a,b,\"2\""),
                new TypedValue(1001, "AeccUiQTOEntityPayItemData")
            };
            foreach (var p in payItems) values.Add(new TypedValue(1000, p));
            // Overrides are a pay item followed by name/value pairs. For (Sod, "QF", 1.5), this
            // writes the ID, a 1070 count of (3 - 1) / 2 = 1, then "QF" as a 1000 string and 1.5
            // as a 1040 real. The loop condition drops an unpaired trailing name.
            if (overrides.Length > 0)
            {
                values.Add(new TypedValue(1001, "AeccUiQTOPayItemFormulaParameters"));
                values.Add(new TypedValue(1000, (string)overrides[0]));
                values.Add(new TypedValue(1070, (short)((overrides.Length - 1) / 2)));
                for (int i = 1; i + 1 < overrides.Length; i += 2)
                {
                    values.Add(new TypedValue(1000, (string)overrides[i]));
                    values.Add(new TypedValue(1040, Convert.ToDouble(overrides[i + 1])));
                }
            }
            line.XData = new ResultBuffer(values.ToArray());
            return line;
        }

        public void Dispose()
        {
            // Only IOException is swallowed, so a locked file leaves the folder behind without
            // failing the test.
            try { Directory.Delete(Dir, true); } catch (IOException) { }
        }
    }
}
