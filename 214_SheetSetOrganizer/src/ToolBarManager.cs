using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace SheetSetOrganizer
{
    /// <summary>
    /// Keeps the window's tool bars: each added bar gets a holder titled with the bar's text, docked on the target's
    /// side (the top when no side is given); a bar is shown or hidden through its holder.
    /// </summary>
    public class ToolBarManager
    {
        private readonly ScrollableControl dockTarget;
        private readonly Form mainForm;
        private readonly List<ToolBarDockHolder> holders = new List<ToolBarDockHolder>();

        public ToolBarManager(ScrollableControl dockTarget, Form mainForm)
        {
            this.dockTarget = dockTarget;
            this.mainForm = mainForm;
        }

        /// <summary>Adds the bar to the target, docked at the side (DockStyle.None: the top).</summary>
        public ToolBarDockHolder AddControl(Control control, DockStyle dockStyle)
        {
            var holder = new ToolBarDockHolder(this, control, dockStyle == DockStyle.None ? DockStyle.Top : dockStyle);
            holders.Add(holder);
            control.Dock = holder.DockStyle;
            if (control.Parent != dockTarget) dockTarget.Controls.Add(control);
            return holder;
        }

        /// <summary>The bars added, in order.</summary>
        public IEnumerable<Control> GetControls() => holders.Select(h => h.Control).ToList();

        /// <summary>The holder of the bar (null for a bar not added).</summary>
        public ToolBarDockHolder GetHolder(Control control) => holders.FirstOrDefault(h => h.Control == control);

        /// <summary>The holder titled so (null when none is).</summary>
        public ToolBarDockHolder GetHolder(string title) => holders.FirstOrDefault(h => h.ToolbarTitle == title);

        public void ShowControl(Control control, bool show)
        {
            control.Visible = show;
        }
    }
}
