// Stand-in for Autodesk.AutoCAD.DatabaseServices.PlotSettings (continued): plot styles and lineweights on the
// page, the window plotted and the rotation.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class PlotSettings
    {
        private bool plotPlotStyles, printLineweights;
        private PlotRotation plotRotation;
        private Extents2d plotWindowArea;

        public bool PlotPlotStyles { get => plotPlotStyles; set { RecordChange(); plotPlotStyles = value; } }
        public bool PrintLineweights { get => printLineweights; set { RecordChange(); printLineweights = value; } }
        public PlotRotation PlotRotation { get => plotRotation; internal set { RecordChange(); plotRotation = value; } }
        [AutodeskHost.HostTransient] public Extents2d PlotWindowArea { get => plotWindowArea; internal set { RecordChange(); plotWindowArea = value; } }
    }
}
