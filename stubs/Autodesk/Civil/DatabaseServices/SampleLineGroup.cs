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
        private List<ObjectId> sectionViews = new List<ObjectId>();

        public ObjectId AlignmentId { get => alignmentId; set { RecordChange(); alignmentId = value; } }

        /// <summary>Files a section view in this group (how the stand-in's drawings are made).</summary>
        public void AddSectionView(ObjectId id) { RecordChange(); sectionViews.Add(id); }

        [AutodeskHost.HostTransient] public SectionViewGroupCollection SectionViewGroups
        {
            get
            {
                var ids = new ObjectIdCollection();
                foreach (var id in sectionViews) if (!id.IsErased) ids.Add(id);
                return new SectionViewGroupCollection { new SectionViewGroup(ids) };
            }
        }
    }
}
