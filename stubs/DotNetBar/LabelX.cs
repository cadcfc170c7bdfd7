// Stand-in for DevComponents.DotNetBar.LabelX: a label with a background ElementStyle.
namespace DevComponents.DotNetBar
{
    public class LabelX : System.Windows.Forms.Label
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
    }
}
