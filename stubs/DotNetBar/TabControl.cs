// Stand-in for DevComponents.DotNetBar.TabControl: a TabStrip on top and the selected tab's panel filling the rest.
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class TabControl : Control, System.ComponentModel.ISupportInitialize
    {
        private readonly TabStrip strip = new TabStrip();

        public TabControl()
        {
            strip.Dock = DockStyle.Top;
            Controls.Add(strip);
        }

        public TabStrip TabStrip { get { return strip; } }
        public TabsCollection Tabs { get { return strip.Tabs; } }
        public TabItem SelectedTab { get { return strip.SelectedTab; } set { strip.SelectedTab = value; } }
        public int SelectedTabIndex { get { return strip.SelectedTabIndex; } set { strip.SelectedTabIndex = value; } }
        public eTabLayoutType TabLayoutType { get { return strip.TabLayoutType; } set { strip.TabLayoutType = value; } }
        public Font SelectedTabFont { get { return strip.SelectedTabFont; } set { strip.SelectedTabFont = value; } }
        public bool CanReorderTabs { get { return strip.CanReorderTabs; } set { strip.CanReorderTabs = value; } }

        public void RecalcLayout()
        {
            PerformLayout();
        }
    
        /// <summary>The designer's initialization brackets (nothing is deferred).</summary>
        public void BeginInit()
        {
        }

        public void EndInit()
        {
            Invalidate();
        }
    }
}
