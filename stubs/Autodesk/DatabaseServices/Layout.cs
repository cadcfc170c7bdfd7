// Stand-in for Autodesk.AutoCAD.DatabaseServices.Layout: a named layout ("Model", "Layout1", ...) tied to its
// model or paper space block record. The stand-in files layouts in the named-objects dictionary's ACAD_LAYOUT
// dictionary, made for a layout record the first time its LayoutId is asked for. Its page setup is its PlotSettings.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Layout : PlotSettings
    {
        private string layoutName = "";
        private ObjectId blockTableRecordId;

        public string LayoutName { get => layoutName; set { RecordChange(); layoutName = value; } }
        public ObjectId BlockTableRecordId { get => blockTableRecordId; set { RecordChange(); blockTableRecordId = value; } }
        public int TabOrder => layoutName == "Model" ? 0 : 1;

        /// <summary>The viewports in the layout's block record, in the order they were added (on the host the first is the layout's own paper space viewport).</summary>
        public ObjectIdCollection GetViewports()
        {
            var ids = new ObjectIdCollection();
            if (blockTableRecordId.Target is BlockTableRecord record)
                foreach (ObjectId id in record)
                    if (id.Target is Viewport && !id.Target.IsErased) ids.Add(id);
            return ids;
        }
    }
}
