// Stand-in for the host's window manager (Bentley.Windowing.WindowManager): docks a form into a WindowContent.
using System.Windows.Forms;

namespace Bentley.Windowing
{
    public class WindowManager
    {
        private static readonly WindowManager instance = new WindowManager();

        public static WindowManager GetForMicroStation()
        {
            return instance;
        }

        /// <summary>The form as a docked (here: floating) window with this title, shown as the host shows a docked panel.</summary>
        public WindowContent DockPanel(Form form, string title, string name, DockLocation location)
        {
            WindowContent content = new WindowContent(form, title);
            content.Show();
            return content;
        }
    }
}
