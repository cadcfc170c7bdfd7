// Stand-in for the host's element redraw (Bentley.DgnPlatformNET.RedrawElems): tools draw previews with it. The
// stand-in host has no view to draw in: DoRedraw draws nothing and changes no model.
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.DgnPlatformNET
{
    public partial class RedrawElems
    {
        public DgnDrawMode DrawMode { get; set; }

        public DrawPurpose DrawPurpose { get; set; }

        public void SetDynamicsViewsFromActiveViewSet(Viewport viewport)
        {
        }

        public void DoRedraw(Element element)
        {
        }
    }
}
