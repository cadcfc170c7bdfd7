// Stand-in for Autodesk.AutoCAD.PlottingServices.PlotConfigInfo: what is known of a plot device configuration.
namespace Autodesk.AutoCAD.PlottingServices
{
    public class PlotConfigInfo
    {
        public PlotConfigInfo() { }
    }
}
