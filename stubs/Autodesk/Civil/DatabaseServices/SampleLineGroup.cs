// Stand-in for Autodesk.Civil.DatabaseServices.SampleLineGroup: a named (Name) group of sample lines along an alignment
// (AlignmentId), filed in model space; its section views are kept by id (one section view group) and saved with
// the drawing.
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices
{
    public class SampleLineGroup : Entity
    {
        private ObjectId alignmentId;
        private string sectionViews = "";

        public ObjectId AlignmentId { get => alignmentId; set { RecordChange(); alignmentId = value; } }
        /// <summary>The section views' handles (hex), separated by spaces.</summary>
        public string SectionViewHandles { get => sectionViews; set { RecordChange(); sectionViews = value ?? ""; } }

        /// <summary>Files a section view in this group (how the stand-in's drawings are made).</summary>
        public void AddSectionView(ObjectId id) { RecordChange(); sectionViews = (sectionViews + " " + id.Handle.Value.ToString("X")).Trim(); }

        [AutodeskHost.HostTransient] public SectionViewGroupCollection SectionViewGroups
        {
            get
            {
                var ids = new ObjectIdCollection();
                foreach (var h in sectionViews.Split(new[] { ' ' }, System.StringSplitOptions.RemoveEmptyEntries))
                    if (Database != null && Database.TryGetObjectId(new Handle(System.Convert.ToInt64(h, 16)), out var id) && !id.IsErased) ids.Add(id);
                return new SectionViewGroupCollection { new SectionViewGroup(ids) };
            }
        }
    }
}
