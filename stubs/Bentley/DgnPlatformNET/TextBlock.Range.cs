// Stand-in for the host's TextBlock.ToString (the block's text) and GetNominalRange (216_Signals sizes its label boxes by
// it): from the block's origin, as wide as its longest line of characters of the style's width and as high as its lines
// of the style's height (master units scaled to the model's units).
using System.Linq;
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public partial class TextBlock
    {
        public override string ToString()
        {
            return Text;
        }

        public DRange3d GetNominalRange()
        {
            string[] lines = Text.Replace("\r\n", "\n").TrimEnd('\n').Split('\n');
            double uor = Model == null ? 1 : Model.Data.UorPerMaster;
            double height = 0, width = 0;
            if (Style != null)
            {
                Style.GetProperty(TextStyleProperty.Height, out height);
                Style.GetProperty(TextStyleProperty.Width, out width);
            }
            DPoint3d high = new DPoint3d(Origin.X + lines.Max(l => l.Length) * width * uor, Origin.Y + lines.Length * height * uor, Origin.Z);
            return DRange3d.FromPoints(Origin, high);
        }
    }
}
