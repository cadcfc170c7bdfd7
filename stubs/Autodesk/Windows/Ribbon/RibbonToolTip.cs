// Stand-in for Autodesk.Windows.RibbonToolTip: a ribbon item's tooltip (title, command, content, images, help).
// Images (WPF image sources on the host) are plain objects here: the stand-in has no WPF, which Mono lacks.
using System;

namespace Autodesk.Windows
{
    public class RibbonToolTip
    {
        public string Title { get; set; }
        public string Command { get; set; }
        public object Content { get; set; }
        public object ExpandedContent { get; set; }
        public Uri ExpandedVideo { get; set; }
        public Uri HelpSource { get; set; }
        public string HelpTopic { get; set; }
        public bool IsHelpEnabled { get; set; }
        public object Image { get; set; }
        public object ExpandedImage { get; set; }
    }
}
