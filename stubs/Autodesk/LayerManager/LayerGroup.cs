// Stand-in for Autodesk.AutoCAD.LayerManager.LayerGroup: a layer filter listing its layers by id.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.LayerManager
{
    public class LayerGroup : LayerFilter
    {
        public ObjectIdCollection LayerIds { get; } = new ObjectIdCollection();
        public override bool IsIdFilter => true;
    }
}
