// Plumbing of the Autodesk host stand-in (no host API): the display. A regeneration (Editor.Regen) draws each entity
// of the current space through the draw overrules that apply to it (Overrule.Overruling on, the overrule registered
// for the entity's class and IsApplicable); what they drew is kept until the next regeneration (Drawn). Highlighted
// entities are kept too (Highlighted).
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;

namespace AutodeskHost
{
    public static class Display
    {
        /// <summary>The entities highlighted now (Entity.Highlight, until Unhighlight).</summary>
        public static HashSet<ObjectId> Highlighted { get; } = new HashSet<ObjectId>();

        /// <summary>The entities the last regeneration drew through an overrule, with what was drawn.</summary>
        public static Dictionary<ObjectId, WorldDraw> Drawn { get; } = new Dictionary<ObjectId, WorldDraw>();

        public static void Regen(Database db)
        {
            Drawn.Clear();
            if (db == null) return;
            var space = db.CurrentSpaceId.Target as BlockTableRecord;
            if (space == null) return;
            foreach (var e in space.Owned.OfType<Entity>().Where(x => !x.IsErased).ToList())
            {
                var rules = Overrule.For(e.GetType()).OfType<DrawableOverrule>().Where(r => r.IsApplicable(e)).ToList();
                if (rules.Count == 0) continue;
                var wd = new WorldDraw();
                foreach (var r in rules) r.WorldDraw(e, wd);
                Drawn[e.ObjectId] = wd;
            }
        }
    }
}
