// Stand-in for the host's run properties of a text block (Bentley.DgnPlatformNET.RunProperties from
// TextBlock.GetRunPropertiesForAdd; 099_BraviLia sizes its fallback label text with them): the font size (UORs) of the
// text appended after, kept as the block's style height and width in master units.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public class RunProperties
    {
        private readonly TextBlock block;

        internal RunProperties(TextBlock block)
        {
            this.block = block;
        }

        public DPoint2d FontSize
        {
            get
            {
                double uor = Uor();
                return new DPoint2d(block.Style.Value(TextStyleProperty.Width) * uor, block.Style.Value(TextStyleProperty.Height) * uor);
            }
            set
            {
                double uor = Uor();
                block.Style.SetProperty(TextStyleProperty.Width, value.X / uor);
                block.Style.SetProperty(TextStyleProperty.Height, value.Y / uor);
            }
        }

        private double Uor()
        {
            double uor = block.Model == null ? 0 : block.Model.GetModelInfo().UorPerMaster;
            return uor > 0 ? uor : 1;
        }
    }

    public partial class TextBlock
    {
        public RunProperties GetRunPropertiesForAdd() { return new RunProperties(this); }
    }
}
