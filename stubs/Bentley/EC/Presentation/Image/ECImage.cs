// Stand-in for the host's EC image (Bentley.EC.Presentation.Image.ECImage), for 019's image provider: an image with
// its key, the file name it would be saved under, and whether it is a default image.
namespace Bentley.EC.Presentation.Image
{
    public class ECImage
    {
        public System.Drawing.Image Image { get; set; }

        public bool IsDefault { get; set; }

        public string SuggestedFileName { get; set; }

        public ImageKey Key { get; set; }
    }
}
