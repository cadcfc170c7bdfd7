// Stand-in for Autodesk.AutoCAD.DatabaseServices.Entity: a drawable object with layer, colour, line type,
// line weight and visibility, owned by a block table record (model space, paper space or a block).
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using AutodeskHost;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract partial class Entity : DBObject
    {
        private string layer = "0";
        private Color color = Color.FromColorIndex(ColorMethod.ByLayer, 256);
        private LineWeight lineWeight = LineWeight.ByLayer;
        private string linetype = "ByLayer";
        private double linetypeScale = 1.0;
        private bool visible = true;

        public string Layer { get => layer; set { RecordChange(); layer = value; } }
        public Color Color { get => color; set { RecordChange(); color = value ?? throw new System.ArgumentNullException(nameof(value)); } }
        public LineWeight LineWeight { get => lineWeight; set { RecordChange(); lineWeight = value; } }
        public string Linetype { get => linetype; set { RecordChange(); linetype = value; } }
        public double LinetypeScale { get => linetypeScale; set { RecordChange(); linetypeScale = value; } }
        public bool Visible { get => visible; set { RecordChange(); visible = value; } }

        [HostTransient]
        public ObjectId LayerId
        {
            get
            {
                if (database == null) return ObjectId.Null;
                var lt = (LayerTable)database.LayerTableId.Target;
                return lt.Has(layer) ? lt[layer] : ObjectId.Null;
            }
            set { Layer = ((SymbolTableRecord)value.Target).Name; }
        }

        [HostTransient]
        public int ColorIndex
        {
            get => color.ColorIndex;
            set => Color = Color.FromColorIndex(ColorMethod.ByAci, (short)value);
        }

        [HostTransient]
        public ObjectId BlockId => OwnerId;

        [HostTransient]
        public string BlockName => (owner as BlockTableRecord)?.Name;

        /// <summary>Highlights the entity on screen (the stand-in keeps it in AutodeskHost.Display.Highlighted).</summary>
        public void Highlight() { if (!ObjectId.IsNull) AutodeskHost.Display.Highlighted.Add(ObjectId); }
        public void Unhighlight() => AutodeskHost.Display.Highlighted.Remove(ObjectId);

        /// <summary>Moves, turns or scales the entity's geometry.</summary>
        public virtual void TransformBy(Matrix3d transform) { }

        /// <summary>The box the entity fills (null for an entity with no extent).</summary>
        [HostTransient]
        public Extents3d? Bounds => PlanIntersection.Bounds(this);

        /// <summary>Adds to points where this entity and the other cross, projected onto the XY plane.</summary>
        public void IntersectWith(Entity entityPointer, Intersect intersectType, Autodesk.AutoCAD.Geometry.Plane projectionPlane,
                                  Autodesk.AutoCAD.Geometry.Point3dCollection points, System.IntPtr thisGraphicSystemMarker, System.IntPtr otherGraphicSystemMarker)
            => PlanIntersection.Intersect(this, entityPointer, intersectType, points);

        public void IntersectWith(Entity entityPointer, Intersect intersectType, Autodesk.AutoCAD.Geometry.Point3dCollection points,
                                  System.IntPtr thisGraphicSystemMarker, System.IntPtr otherGraphicSystemMarker)
            => PlanIntersection.Intersect(this, entityPointer, intersectType, points);

        /// <summary>A copy of the entity that belongs to no database.</summary>
        public virtual object Clone()
        {
            var copy = (Entity)MemberwiseClone();
            copy.database = null;
            copy.owner = null;
            copy.ownerKey = null;
            copy.handle = 0;
            copy.xdata = new System.Collections.Generic.List<TypedValue>(xdata);
            return copy;
        }

        public void SetDatabaseDefaults() => SetDatabaseDefaults(database ?? HostApplicationServices.WorkingDatabase);

        public void SetDatabaseDefaults(Database db)
        {
            if (db == null) return;
            var clayer = db.Clayer.Target as LayerTableRecord;
            if (clayer != null) Layer = clayer.Name;
        }
    }
}
