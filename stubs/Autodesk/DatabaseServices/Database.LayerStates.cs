// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database (continued): the drawing's layer state manager.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        private LayerStateManager layerStateManager;
        public LayerStateManager LayerStateManager => layerStateManager ?? (layerStateManager = new LayerStateManager(this));
    }
}
