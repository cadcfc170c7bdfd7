// Stand-in for Autodesk.Windows.RibbonItem: the base of what a ribbon panel shows. The images are WPF image sources;
// they are kept in object fields so the class loads where WPF is missing (Mono).
namespace Autodesk.Windows
{
    public class RibbonItem
    {
        private object image, largeImage;

        public string Id { get; set; }
        public string Text { get; set; }
        public bool ShowText { get; set; }
        public RibbonItemSize Size { get; set; }
        public object ToolTip { get; set; }
        public System.Windows.Media.ImageSource Image { get => (System.Windows.Media.ImageSource)image; set => image = value; }
        public System.Windows.Media.ImageSource LargeImage { get => (System.Windows.Media.ImageSource)largeImage; set => largeImage = value; }
    }
}
