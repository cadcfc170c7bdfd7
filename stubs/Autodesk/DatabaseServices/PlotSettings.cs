// Stand-in for Autodesk.AutoCAD.DatabaseServices.PlotSettings: a named page setup (device, media, plot area,
// scale, centering). Layout derives from it; CopyFrom takes over another setup's values.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class PlotSettings : DBObject
    {
        private string plotConfigurationName = "None";
        private string canonicalMediaName = "";
        private PlotType plotType = PlotType.Layout;
        private bool useStandardScale;
        private StdScaleType stdScaleType = StdScaleType.StdScale1To1;
        private bool plotCentered;
        private bool modelType;

        public PlotSettings() { }
        public PlotSettings(bool modelType) { this.modelType = modelType; }

        public bool ModelType { get => modelType; set { RecordChange(); modelType = value; } }
        public string PlotConfigurationName { get => plotConfigurationName; set { RecordChange(); plotConfigurationName = value; } }
        public string CanonicalMediaName { get => canonicalMediaName; set { RecordChange(); canonicalMediaName = value; } }
        public PlotType PlotType { get => plotType; set { RecordChange(); plotType = value; } }
        public bool UseStandardScale { get => useStandardScale; set { RecordChange(); useStandardScale = value; } }
        public StdScaleType StdScaleType { get => stdScaleType; set { RecordChange(); stdScaleType = value; } }
        public bool PlotCentered { get => plotCentered; set { RecordChange(); plotCentered = value; } }

        /// <summary>
        /// Only these six values are taken over; ModelType, rotation, window and the plot-style and
        /// lineweight flags stay as they were, whereas AutoCAD's CopyFrom copies the whole page
        /// setup.
        /// </summary>
        public void CopyFrom(PlotSettings other)
        {
            RecordChange();
            plotConfigurationName = other.plotConfigurationName;
            canonicalMediaName = other.canonicalMediaName;
            plotType = other.plotType;
            useStandardScale = other.useStandardScale;
            stdScaleType = other.stdScaleType;
            plotCentered = other.plotCentered;
        }
    }
}
