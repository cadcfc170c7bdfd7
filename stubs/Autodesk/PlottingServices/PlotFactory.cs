// Stand-in for Autodesk.AutoCAD.PlottingServices.PlotFactory: hands out the plot engine; one plot runs at a time
// (ProcessPlotState is ForegroundPlotting while an engine is undisposed).
namespace Autodesk.AutoCAD.PlottingServices
{
    public static class PlotFactory
    {
        internal static PlotEngine Running;

        public static ProcessPlotState ProcessPlotState => Running == null ? ProcessPlotState.NotPlotting : ProcessPlotState.ForegroundPlotting;

        public static PlotEngine CreatePublishEngine()
        {
            if (Running != null) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: another plot is in progress");
            return Running = new PlotEngine();
        }

        public static PlotEngine CreatePreviewEngine(int flags) => CreatePublishEngine();
    }
}
