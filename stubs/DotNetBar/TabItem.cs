// Stand-in for DevComponents.DotNetBar.TabItem: a tab of a TabStrip or TabControl and the control it shows when selected.
using System.ComponentModel;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class TabItem : BaseItem
    {
        public TabItem()
        {
        }

        public TabItem(IContainer container)
        {
            container?.Add(this);
        }

        public Control AttachedControl { get; set; }

        public System.Drawing.Image Image { get; set; }
    }
}
