using System.Windows.Forms;

namespace SheetSetOrganizer
{
    /// <summary>A tool bar kept by the ToolBarManager: the bar, its title (the bar's text) and its docked side.</summary>
    public class ToolBarDockHolder
    {
        internal ToolBarDockHolder(ToolBarManager manager, Control control, DockStyle dockStyle)
        {
            Manager = manager;
            Control = control;
            DockStyle = dockStyle;
        }

        public ToolBarManager Manager { get; }
        public Control Control { get; }
        public DockStyle DockStyle { get; }
        public string ToolbarTitle => Control.Text;
        public bool Visible => Control.Visible;
    }
}
