// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database (continued): the drawing's layer filter tree. The stand-in
// keeps it with the open database (it is not written to the drawing file).
using Autodesk.AutoCAD.LayerManager;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        private LayerFilterTree layerFilters;

        public LayerFilterTree LayerFilters
        {
            get => layerFilters ?? (layerFilters = new LayerFilterTree());
            set => layerFilters = value;
        }
    }
}
