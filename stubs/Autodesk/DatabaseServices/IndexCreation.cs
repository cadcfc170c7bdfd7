// Stand-in for Autodesk.AutoCAD.DatabaseServices.IndexCreation: the host's index-creation flags (a plain number).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum IndexCreation
    {
        NoIndex = 0,
        LayerIndex = 1,
        SpatialIndex = 2,
        LayerAndSpatialIndex = 3,
    }
}
