// Stand-in for Autodesk.Civil.DatabaseServices.SectionViewGroup: a set of section views of one sample line group.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices
{
    public class SectionViewGroup
    {
        private readonly ObjectIdCollection ids;
        internal SectionViewGroup(ObjectIdCollection ids) { this.ids = ids; }
        public ObjectIdCollection GetSectionViewIds() => ids;
    }
}
