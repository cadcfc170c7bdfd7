// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database (continued): the annotation scale, tile mode and extents
// of the drawing, its multileader styles, and copying symbol table records (layers, blocks) between drawings.
using System;
using System.Globalization;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        /// <summary>The current annotation scale (header CANNOSCALE, "paper:drawing"; 1:1 when unset).</summary>
        public AnnotationScale Cannoscale
        {
            get
            {
                var p = (GetHeaderValue("CANNOSCALE") ?? "1:1").Split(':');
                if (p.Length == 2 && double.TryParse(p[0], NumberStyles.Float, Inv, out var a) && double.TryParse(p[1], NumberStyles.Float, Inv, out var b) && b != 0)
                    return new AnnotationScale { Name = p[0] + ":" + p[1], PaperUnits = a, DrawingUnits = b };
                return new AnnotationScale();
            }
            set => SetHeaderValue("CANNOSCALE", value.PaperUnits.ToString(Inv) + ":" + value.DrawingUnits.ToString(Inv));
        }

        /// <summary>Model space is current (header TILEMODE; true when unset).</summary>
        public bool TileMode
        {
            get => GetHeaderValue("TILEMODE") != "0";
            set => SetHeaderValue("TILEMODE", value ? "1" : "0");
        }

        public Point3d Extmin => SpaceExtents(BlockTableRecord.ModelSpace).MinPoint;
        public Point3d Extmax => SpaceExtents(BlockTableRecord.ModelSpace).MaxPoint;
        public Point3d Pextmin => SpaceExtents(BlockTableRecord.PaperSpace).MinPoint;
        public Point3d Pextmax => SpaceExtents(BlockTableRecord.PaperSpace).MaxPoint;

        /// <summary>The box of a space's entities (an empty drawing's extents run from 1E20 down to -1E20, as the host's).</summary>
        private Extents3d SpaceExtents(string space)
        {
            var bt = blockTable as BlockTable;
            var btr = bt != null && bt.Has(space) ? bt[space].Target as BlockTableRecord : null;
            var boxes = btr == null ? new Extents3d[0] : btr.Owned.OfType<Entity>().Where(e => !e.erased).Select(e => e.Bounds).Where(b => b.HasValue).Select(b => b.Value).ToArray();
            if (boxes.Length == 0) return new Extents3d(new Point3d(1e20, 1e20, 1e20), new Point3d(-1e20, -1e20, -1e20));
            return new Extents3d(new Point3d(boxes.Min(b => b.MinPoint.X), boxes.Min(b => b.MinPoint.Y), boxes.Min(b => b.MinPoint.Z)),
                                 new Point3d(boxes.Max(b => b.MaxPoint.X), boxes.Max(b => b.MaxPoint.Y), boxes.Max(b => b.MaxPoint.Z)));
        }

        /// <summary>The multileader style dictionary (ACAD_MLEADERSTYLE in the named objects), with its Standard style.</summary>
        public ObjectId MLeaderStyleDictionaryId
        {
            get
            {
                var nod = (DBDictionary)namedObjects;
                if (nod.Contains("ACAD_MLEADERSTYLE")) return nod.GetAt("ACAD_MLEADERSTYLE");
                var styles = new DBDictionary();
                nod.SetAt("ACAD_MLEADERSTYLE", styles);
                styles.SetAt("Standard", new MLeaderStyle { Name = "Standard" });
                return styles.ObjectId;
            }
        }

        /// <summary>
        /// Copies symbol table records (layers, blocks with their entities, ...) of this drawing into the table of
        /// another drawing; a record of the same name there is kept (Ignore) or overwritten (Replace). The mapping
        /// gets each original and its copy.
        /// </summary>
        public void WblockCloneObjects(ObjectIdCollection identifiers, ObjectId id, IdMapping mapping, DuplicateRecordCloning cloning, bool deferTranslation)
        {
            var table = id.Target as SymbolTable ?? throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput: not a symbol table");
            foreach (ObjectId source in identifiers)
            {
                var record = source.Target as SymbolTableRecord;
                if (record == null) continue;
                ObjectId copyId;
                if (table.Has(record.Name))
                {
                    copyId = table[record.Name];
                    if (cloning == DuplicateRecordCloning.Replace) CopyRecord(record, (SymbolTableRecord)copyId.Target);
                }
                else
                {
                    var copy = (SymbolTableRecord)Activator.CreateInstance(record.GetType(), true);
                    copy.Name = record.Name;
                    copyId = table.Add(copy);
                    CopyRecord(record, copy);
                }
                mapping?.Add(new IdPair(source, copyId, true));
            }
        }

        // Plain properties (not ids, which belong to the other drawing) and, for a block, its entities.
        private static void CopyRecord(SymbolTableRecord from, SymbolTableRecord to)
        {
            foreach (var p in from.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (!p.CanRead || !p.CanWrite || p.Name == "Name" || p.GetIndexParameters().Length > 0) continue;
                var t = p.PropertyType;
                if (t == typeof(ObjectId) || !(t.IsPrimitive || t.IsEnum || t == typeof(string) || t.IsValueType || t == typeof(Colors.Color))) continue;
                try { p.SetValue(to, p.GetValue(from)); } catch (TargetInvocationException) { }
            }
            if (from is BlockTableRecord fb && to is BlockTableRecord tb)
            {
                foreach (var old in tb.Owned.OfType<Entity>().ToList()) old.Erase();
                foreach (var e in fb.Owned.OfType<Entity>().Where(e => !e.erased).ToList()) tb.AppendEntity((Entity)e.Clone());
            }
        }
    }
}
