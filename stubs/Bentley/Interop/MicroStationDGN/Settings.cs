// Stand-in for the host's COM active settings (Bentley.Interop.MicroStationDGN.Settings, the application's
// ActiveSettings): the active text style, dimension style and level, and whether annotation scale is on. Elements the
// stand-in's Create methods make take the active text style.
namespace Bentley.Interop.MicroStationDGN
{
    public partial class Settings
    {
        internal Settings() { }

        public TextStyle TextStyle { get; set; } = new Bentley.Host.Com.TextStyleObject("Style (none)", 1, 1);
        internal DimensionStyle DimensionStyle { get; set; }
        public bool AnnotationScaleEnabled { get; set; }

        public bool SnapLockEnabled { get; set; }

        /// <summary>The locate tolerance (pixels), the active colour and line weight, and the active line style.</summary>
        public int LocateTolerance { get; set; } = 10;
        public int Color { get; set; }
        public int LineWeight { get; set; }
        public LineStyle LineStyle { get; set; }

        /// <summary>The active level (the host's active level).</summary>
        public Level Level
        {
            get { return Bentley.Host.HostRuntime.ActiveDesign == null ? null : new Bentley.Host.Com.LevelsObject(Bentley.Host.HostRuntime.ActiveDesign).Find(Bentley.Host.HostRuntime.ActiveLevel); }
            set { if (value != null) Bentley.Host.HostRuntime.ActiveLevel = value.Name; }
        }
    }
}
