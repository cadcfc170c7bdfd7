// Stand-in for Autodesk.AutoCAD.DatabaseServices.PlotType: the area a page setup plots.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum PlotType { Display = 0, Extents = 1, Limits = 2, View = 3, Window = 4, Layout = 5 }
}
