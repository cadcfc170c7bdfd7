// Stand-in for Autodesk.AutoCAD.PlottingServices.PlotPageInfo: the page a plot engine writes.
namespace Autodesk.AutoCAD.PlottingServices
{
    public class PlotPageInfo
    {
        public int EntityCount { get; internal set; }
    }
}
