// Stand-in for Autodesk.AutoCAD.PlottingServices.PlotInfoValidator: checks a PlotInfo (a layout to plot, a
// device that can plot) and records the settings the plot will use.
using Autodesk.AutoCAD.DatabaseServices;
using AutodeskHost;

namespace Autodesk.AutoCAD.PlottingServices
{
    public class PlotInfoValidator
    {
        public MatchingPolicy MediaMatchingPolicy { get; set; }

        public void Validate(PlotInfo info)
        {
            var layout = info.Layout.IsNull ? null : info.Layout.Target as Layout;
            if (layout == null) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: no layout to plot");
            var settings = info.OverrideSettings ?? layout;
            if (string.IsNullOrEmpty(settings.PlotConfigurationName) || settings.PlotConfigurationName == "None" || !Plotters.Exists(settings.PlotConfigurationName))
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: no plot device set for " + layout.LayoutName);
            info.ValidatedSettings = settings;
        }
    }
}
