// Stand-in for Autodesk.AutoCAD.LayerManager.LayerFilter: a named layer filter (its expression, e.g. NAME=="C-*")
// with the filters nested in it.
namespace Autodesk.AutoCAD.LayerManager
{
    public class LayerFilter
    {
        public LayerFilter() { NestedFilters = new LayerFilterCollection(this); }

        public string Name { get; set; } = "";
        public string FilterExpression { get; set; } = "";
        public bool AllowDelete { get; set; } = true;
        public bool AllowNested { get; set; } = true;
        public bool AllowRename { get; set; } = true;
        public LayerFilter Parent { get; internal set; }
        public LayerFilterCollection NestedFilters { get; }
        public virtual bool IsIdFilter => false;
    }
}
