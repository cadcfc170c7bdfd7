// Stand-in for Autodesk.AutoCAD.DatabaseServices.PlotSettingsValidator: sets page-setup values, checking the
// device and media against the host's plotters (AutodeskHost.Plotters). An unknown device or media throws
// eInvalidInput, as the host does.
using System.Collections.Specialized;
using System.Linq;
using AutodeskHost;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class PlotSettingsValidator
    {
        private PlotSettingsValidator() { }

        public static PlotSettingsValidator Current { get; } = new PlotSettingsValidator();

        public void SetPlotType(PlotSettings settings, PlotType type) => settings.PlotType = type;
        public void SetUseStandardScale(PlotSettings settings, bool useStandard) => settings.UseStandardScale = useStandard;

        public void SetStdScaleType(PlotSettings settings, StdScaleType scaleType)
        {
            if (!settings.UseStandardScale) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: standard scale is off");
            settings.StdScaleType = scaleType;
        }

        public void SetPlotCentered(PlotSettings settings, bool centered) => settings.PlotCentered = centered;

        public void SetPlotConfigurationName(PlotSettings settings, string plotDeviceName, string mediaName)
        {
            if (!Plotters.Exists(plotDeviceName))
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: no plot device " + plotDeviceName);
            if (mediaName != null && !Plotters.MediaNames.Contains(mediaName))
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: no media " + mediaName);
            settings.PlotConfigurationName = plotDeviceName;
            if (mediaName != null) settings.CanonicalMediaName = mediaName;
        }

        public StringCollection GetPlotDeviceList()
        {
            var list = new StringCollection();
            foreach (var d in Plotters.DeviceNames()) list.Add(d);
            return list;
        }

        /// <summary>
        /// settings is ignored and every device gets the one media list, whereas AutoCAD lists the
        /// media of the settings' own device.
        /// </summary>
        public StringCollection GetCanonicalMediaNameList(PlotSettings settings)
        {
            var list = new StringCollection();
            foreach (var m in Plotters.MediaNames) list.Add(m);
            return list;
        }

        /// <summary>
        /// Does nothing, since the lists here are read from Plotters on each call; in AutoCAD it
        /// reloads the device and media lists.
        /// </summary>
        public void RefreshLists(PlotSettings settings) { }
    }
}
