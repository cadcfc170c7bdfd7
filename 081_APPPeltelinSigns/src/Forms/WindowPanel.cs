using System.Windows;

namespace APP.PeltelinSigns.Forms
{
    /// <summary>
    /// The borderless window the label-select jig shows beside the cursor over a sign panel (written from
    /// the jig's calls): it holds 104's ToolTipPanel and shows the panel's name,
    /// size, first pay item, assembly and alignment.
    /// </summary>
    public class WindowPanel : Window
    {
        private readonly ToolTipPanel content = new ToolTipPanel();

        public WindowPanel()
        {
            WindowStyle = WindowStyle.None;
            ResizeMode = ResizeMode.NoResize;
            SizeToContent = SizeToContent.WidthAndHeight;
            ShowInTaskbar = false;
            ShowActivated = false;
            Topmost = true;
            Content = content;
        }

        public void SetText(string panelName, string size, string payItem, string assembly, string alignment)
        {
            content.PanelName.Content = panelName;
            content.PanelSize.Content = size;
            content.PanelPayItem.Content = payItem;
            content.PanelAssembly.Content = assembly;
            content.PanelAlignment.Content = alignment;
        }

        /// <summary>Places the window just right of and below the given screen point.</summary>
        public void Move(int x, int y)
        {
            Left = x + 15;
            Top = y + 15;
        }
    }
}
