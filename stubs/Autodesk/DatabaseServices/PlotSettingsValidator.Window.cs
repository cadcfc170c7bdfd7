// Stand-in for Autodesk.AutoCAD.DatabaseServices.PlotSettingsValidator (continued): the window and rotation of a
// page setup.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class PlotSettingsValidator
    {
        public void SetPlotWindowArea(PlotSettings settings, Extents2d newArea) => settings.PlotWindowArea = newArea;
        public void SetPlotRotation(PlotSettings settings, PlotRotation newRotation) => settings.PlotRotation = newRotation;
    }
}
