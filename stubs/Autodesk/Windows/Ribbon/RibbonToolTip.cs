// Stand-in for Autodesk.Windows.RibbonToolTip: a ribbon item's tooltip (title, command, content, images, help).
// The images are WPF image sources kept in object fields so the class loads where WPF is missing (Mono).
using System;

namespace Autodesk.Windows
{
    public class RibbonToolTip
    {
        private object image, expandedImage;

        public string Title { get; set; }
        public string Command { get; set; }
        public object Content { get; set; }
        public object ExpandedContent { get; set; }
        public Uri ExpandedVideo { get; set; }
        public Uri HelpSource { get; set; }
        public string HelpTopic { get; set; }
        public bool IsHelpEnabled { get; set; }
        public System.Windows.Media.ImageSource Image { get => (System.Windows.Media.ImageSource)image; set => image = value; }
        public System.Windows.Media.ImageSource ExpandedImage { get => (System.Windows.Media.ImageSource)expandedImage; set => expandedImage = value; }
    }
}
