// Stand-in for Autodesk.Civil.DatabaseServices.Label: a civil label at a location, drawn with a label style; its
// text components show the style's contents unless the label overrides them (by component id).
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    public abstract class Label : Entity
    {
        private Point3d labelLocation;
        private ObjectId styleId;
        private string overrides = "";

        public Point3d LabelLocation { get => labelLocation; set { RecordChange(); labelLocation = value; } }
        public ObjectId StyleId { get => styleId; set { RecordChange(); styleId = value; } }

        /// <summary>The text overrides as "handle=text" lines (kept with the drawing).</summary>
        public string TextOverrides { get => overrides; set { RecordChange(); overrides = value ?? ""; } }

        private Dictionary<string, string> Overrides() =>
            overrides.Split('\n').Where(l => l.Contains("=")).ToDictionary(l => l.Substring(0, l.IndexOf('=')), l => l.Substring(l.IndexOf('=') + 1));

        public ObjectIdCollection GetTextComponentIds()
        {
            var style = styleId.Target as Autodesk.Civil.DatabaseServices.Styles.LabelStyle;
            var ids = new ObjectIdCollection();
            if (style != null)
                foreach (var id in style.GetComponents(Autodesk.Civil.DatabaseServices.Styles.LabelStyleComponentType.Text)) ids.Add(id);
            return ids;
        }

        /// <summary>The label's text of the component: its override, else "&lt;[Label Text]&gt;" (the style's text).</summary>
        public string GetTextComponentOverride(ObjectId componentId) =>
            Overrides().TryGetValue(componentId.Handle.ToString(), out var text) ? text : "<[Label Text]>";

        public void SetTextComponentOverride(ObjectId componentId, string text)
        {
            var all = Overrides();
            all[componentId.Handle.ToString()] = (text ?? "").Replace("\n", " ");
            TextOverrides = string.Join("\n", all.Select(p => p.Key + "=" + p.Value));
        }

        public override void TransformBy(Matrix3d transform)
        {
            base.TransformBy(transform);
            LabelLocation = LabelLocation.TransformBy(transform);
        }
    }
}
