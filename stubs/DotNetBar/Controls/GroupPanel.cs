// Stand-in for DevComponents.DotNetBar.Controls.GroupPanel: a panel with a caption (its Text) and an ElementStyle.
namespace DevComponents.DotNetBar.Controls
{
    public class GroupPanel : DevComponents.DotNetBar.PanelEx
    {
        public new DevComponents.DotNetBar.ElementStyle Style { get; } = new DevComponents.DotNetBar.ElementStyle();
        public DevComponents.DotNetBar.ElementStyle StyleMouseOver { get; } = new DevComponents.DotNetBar.ElementStyle();
        public DevComponents.DotNetBar.ElementStyle StyleMouseDown { get; } = new DevComponents.DotNetBar.ElementStyle();
        public bool DrawTitleBox { get; set; } = true;
    }
}
