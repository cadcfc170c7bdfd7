// Stand-in for Autodesk.AutoCAD.PlottingServices.ProcessPlotState.
namespace Autodesk.AutoCAD.PlottingServices
{
    public enum ProcessPlotState { NotPlotting = 0, ForegroundPlotting = 1, BackgroundPlotting = 2 }
}
