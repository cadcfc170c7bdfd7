// Stand-in for the host's named image library (Bentley.UI.NamedImageManager): the host's icons cannot be had, so each name
// gets a blank 16 x 16 image of its own, made once and handed out again for the same name.
using System.Collections.Generic;
using System.Drawing;

namespace Bentley.UI
{
    public partial class NamedImageManager
    {
        private static readonly NamedImageManager s_instance = new NamedImageManager();
        private readonly Dictionary<string, Image> images = new Dictionary<string, Image>();

        public static NamedImageManager Instance
        {
            get { return s_instance; }
        }

        public Image GetImage(string name)
        {
            Image image;
            if (!images.TryGetValue(name, out image))
                images[name] = image = new Bitmap(16, 16);
            return image;
        }
    }
}
