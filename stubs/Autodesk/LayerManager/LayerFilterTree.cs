// Stand-in for Autodesk.AutoCAD.LayerManager.LayerFilterTree: a drawing's layer filters (Root and the filters nested
// below it) and the current one.
namespace Autodesk.AutoCAD.LayerManager
{
    public class LayerFilterTree
    {
        public LayerFilterTree() : this(new LayerFilter { Name = "All", AllowDelete = false, AllowRename = false }, null) { }

        public LayerFilterTree(LayerFilter root, LayerFilter current)
        {
            Root = root;
            Current = current;
        }

        public LayerFilter Root { get; }
        public LayerFilter Current { get; }
    }
}
