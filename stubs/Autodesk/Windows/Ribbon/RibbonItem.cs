// Stand-in for Autodesk.Windows.RibbonItem: the base of what a ribbon panel shows. Images (WPF image sources on the host)
// are plain objects here: the stand-in has no WPF, which Mono lacks.
namespace Autodesk.Windows
{
    public class RibbonItem
    {
        public string Id { get; set; }
        public string Text { get; set; }
        public bool ShowText { get; set; }
        public RibbonItemSize Size { get; set; }
        public object ToolTip { get; set; }
        public object Image { get; set; }
        public object LargeImage { get; set; }
    }
}
