using System.Collections.Generic;
using System.Windows;

namespace APP.PeltelinSigns.Forms
{
    /// <summary>
    /// The borderless window the label-select jig shows beside the cursor over a sign post (written from
    /// the jig's calls): it holds 104's ToolTipPost and shows the post's pay
    /// items, station, assembly and alignment.
    /// </summary>
    public class WindowPost : Window
    {
        private readonly ToolTipPost content = new ToolTipPost();

        public WindowPost()
        {
            WindowStyle = WindowStyle.None;
            ResizeMode = ResizeMode.NoResize;
            SizeToContent = SizeToContent.WidthAndHeight;
            ShowInTaskbar = false;
            ShowActivated = false;
            Topmost = true;
            Content = content;
        }

        public void SetText(List<string> payItems, string station, string assembly, string alignment)
        {
            content.PostPayItem.Content = string.Join(", ", payItems);
            content.PostStation.Content = station;
            content.PostAssembly.Content = assembly;
            content.PostAlignment.Content = alignment;
        }

        /// <summary>Places the window just right of and below the given screen point.</summary>
        public void Move(int x, int y)
        {
            Left = x + 15;
            Top = y + 15;
        }
    }
}
