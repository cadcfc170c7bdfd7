// Stand-in for the host's container of grouped property panels (Bentley.UI.Controls.WinForms.GroupPanelContainer): a
// scrolling panel that stacks its group panels top to bottom.
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Bentley.UI.Controls.WinForms
{
    public class GroupPanelContainer : FlowLayoutPanel
    {
        public GroupPanelContainer()
        {
            FlowDirection = FlowDirection.TopDown;
            WrapContents = false;
            AutoScroll = true;
        }

        /// <summary>The group panels it holds, in order.</summary>
        public IEnumerable<GroupPanel> GroupPanels
        {
            get { return Controls.OfType<GroupPanel>().ToList(); }
        }
    }
}
