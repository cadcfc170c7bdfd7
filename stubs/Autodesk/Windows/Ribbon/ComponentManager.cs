// Stand-in for Autodesk.Windows.ComponentManager: the host's user-interface components; Ribbon is the host's one
// ribbon (the same control as Autodesk.AutoCAD.Ribbon.RibbonServices.RibbonPaletteSet.RibbonControl).
namespace Autodesk.Windows
{
    public static class ComponentManager
    {
        public static RibbonControl Ribbon { get; } = new RibbonControl();

        /// <summary>Raised when one of the host's tooltips opens (the sender is the Autodesk.Internal.Windows.ToolTip).</summary>
        public static event System.EventHandler ToolTipOpened;

        public static void OnToolTipOpened(Autodesk.Internal.Windows.ToolTip toolTip) => ToolTipOpened?.Invoke(toolTip, System.EventArgs.Empty);
    }
}
