// Stand-in for Autodesk.AutoCAD.PlottingServices.PlotInfo: what to plot (a layout) and the page setup that
// overrides the layout's own; PlotInfoValidator fills ValidatedSettings.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.PlottingServices
{
    public class PlotInfo
    {
        public ObjectId Layout { get; set; }
        public PlotSettings OverrideSettings { get; set; }
        public PlotSettings ValidatedSettings { get; internal set; }
        public bool IsValidated => ValidatedSettings != null;
    }
}
