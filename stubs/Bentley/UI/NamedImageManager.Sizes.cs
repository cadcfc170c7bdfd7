// Stand-in for the host's sized images of the named image library (Bentley.UI.NamedImageManager GetImageBySize /
// GetIconBySize), for 019's quick tools, image provider and navigator: each name and size gets a blank image (and icon)
// of its own, made once and handed out again for the same name and size.
using System.Collections.Generic;
using System.Drawing;

namespace Bentley.UI
{
    public partial class NamedImageManager
    {
        private readonly Dictionary<string, Image> sizedImages = new Dictionary<string, Image>();
        private readonly Dictionary<string, Icon> sizedIcons = new Dictionary<string, Icon>();

        public Image GetImageBySize(string name, Size size)
        {
            string key = name + "|" + size.Width + "x" + size.Height;
            Image image;
            if (!sizedImages.TryGetValue(key, out image))
                sizedImages[key] = image = new Bitmap(size.Width, size.Height);
            return image;
        }

        public Icon GetIconBySize(string name, Size size)
        {
            string key = name + "|" + size.Width + "x" + size.Height;
            Icon icon;
            if (!sizedIcons.TryGetValue(key, out icon))
                sizedIcons[key] = icon = Icon.FromHandle(((Bitmap)GetImageBySize(name, size)).GetHicon());
            return icon;
        }
    }
}
